Imports Bentley.SelectServer.ManagedClient
Imports SYMENIA.CalroTec.Utilities

Namespace SYMENIAAuthorization
''' <summary>
''' Holds one process-wide licensing client and, for each of four product families, the granted
''' product, the usage GUID and the licence type. StartMonitoring must run first because nearly
''' every member calls through _client. StartLicense fills a family's fields, and the query methods
''' read them. Feature tracking turns a model into a usage GUID through the two GetUsageID
''' overloads. StopLicense, StopAllLicenses and StopMonitoring release the fields again.
''' </summary>
Public Class LicenseManager

    Public Const REGIONLIMIT As Integer = 10 'regions
    Public Const MATERIALLIMIT As Integer = 3 'material vertices
    Public Const SURFACELIMIT As Integer = 3 'surface elements
    Public Const DYNAMICPROGRAMMINGREGIONLIMIT As Integer = 2 'regions

#Region "Bentley Licensing Interface"
    ''' <summary>
    ''' Created by StartMonitoring and disposed and set to Nothing by StopMonitoring. Members that
    ''' call through it fail if StartMonitoring has not run, even feature calls that would otherwise
    ''' skip tracking.
    ''' </summary>
    Private Shared _client As Client = Nothing
    ''' <summary>
    ''' True only while ClientEventHandler is attached, so StopMonitoring detaches the handler
    ''' exactly once per attachment.
    ''' </summary>
    Private Shared _clientEvents As Boolean = False

    ''' <summary>
    ''' One slot per family: the six PRINOTEC IDs share the first, and the 2D and 3D LE IDs share
    ''' the last. A slot is non-Nothing only after StartLicense gets a granted status, and any stop
    ''' call clears it.
    ''' </summary>
    Private Shared _productPRINOTEC2D As Product = Nothing
    Private Shared _productGEOSELECT As Product = Nothing
    Private Shared _productSVDESIGNER As Product = Nothing
    Private Shared _productPLAXISLE As Product = Nothing


    ''' <summary>
    ''' Guid.Empty means no usage is held for that family. The stop methods call the client only for
    ''' a non-empty value and reset it afterwards. GetUsageID passes these values to feature
    ''' tracking, which skips the client call when it receives Guid.Empty.
    ''' </summary>
    Private Shared _usagePRINOTEC2D As Guid = Guid.Empty
    Private Shared _usageGEOSELECT As Guid = Guid.Empty
    Private Shared _usageSVDESIGNER As Guid = Guid.Empty
    Private Shared _usagePLAXISLE As Guid = Guid.Empty

    ''' <summary>
    ''' Written by StartLicense with the client's reported type after a granted start, or with 0
    ''' after a refused one. IsCommercialProductLicense compares these values against 2.
    ''' </summary>
    Private Shared _licenseTypePRINOTEC2D As LicenseType = CType(0, LicenseType)
    Private Shared _licenseTypeGEOSELECT As LicenseType = CType(0, LicenseType)
    Private Shared _licenseTypeSVDESIGNER As LicenseType = CType(0, LicenseType)
    Private Shared _licenseTypePLAXISLE As LicenseType = CType(0, LicenseType)

    ''' <summary>
    ''' Starts one day in the past so the first lost-licence failure shows its dialog at once. After
    ''' that, MarkFeatureHelper and StartFeatureHelper share this timestamp to show the dialog at
    ''' most once per 60 seconds.
    ''' </summary>
    Private Shared _licenseLostTimer As DateTime = Date.Now.AddDays(-1)

    Public Shared Sub OpenActivationWizard()
        ' The executable path is built from the client's install location, so _client must already
        ' exist.
        Call Process.Start(New ProcessStartInfo With {.FileName = IO.Path.Combine(_client.GetInstallLocation, "Bentley.Licensing.ActivationWizard.exe")})
    End Sub

    Public Shared Sub OpenLicensingTool()
        Call Process.Start(New ProcessStartInfo With {.FileName = IO.Path.Combine(_client.GetInstallLocation, "Bentley.Licensing.LicenseTool.exe")})
    End Sub

    ''' <summary>
    ''' Asks the client for the product's status with an empty second argument, logs the product
    ''' name, enum name and numeric code, and hands the status back as a plain integer.
    ''' </summary>
    Public Shared Function GetLicenseStatus(productID As VendorCode.BENTLEY_PRODUCT_ID) As Integer
        Dim status As LicenseStatus = CInt(110)

        status = _client.GetStatus(productID, "")

        NLog.LogManager.GetCurrentClassLogger.Info("Checking license for """ & VendorCode.BentleyProductName(productID, GlobalSettings.SYMENIA_SOFTWARE.NULL, False) & """ {" & productID & "} returned status " & System.Enum.GetName(GetType(LicenseStatus), status) & " {" & status & "}")

        Return status
    End Function

    Public Shared Function StartLicense(handle As IntPtr, productID As VendorCode.BENTLEY_PRODUCT_ID) As Integer
        ' Starting without a project passes Guid.Empty as the project ID to the full overload.
        Return StartLicense(handle, productID, Guid.Empty)
    End Function

    ''' <summary>
    ''' Each call builds a fresh product carrying the current software version and new client
    ''' attributes. The stored slot and the identity test below depend on that new instance.
    ''' </summary>
    Public Shared Function StartLicense(handle As IntPtr, productID As VendorCode.BENTLEY_PRODUCT_ID, projectID As Guid) As Integer
        Dim clientAttributes As ClientAttributes = _client.CreateClientAttributes()
        Dim product As Product = New Product(productID, "", "", GlobalSettings.SoftwareVersion, clientAttributes)
        Dim _runstatus As LicenseRunStatus = CInt(1003)

        ' The product is stored in its family slot before the client call, and the block below
        ' clears it if the start is refused. An ID matching none of these cases makes no client
        ' call, and _runstatus keeps its starting value 1003, which is not one of the granted
        ' codes.
        Select Case productID
            Case VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_2D, VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_2D_ADVANCED, VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_2D_ULTIMATE, VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_3D, VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_3D_ADVANCED, VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_3D_ULTIMATE
                _productPRINOTEC2D = product
                ' The family's usage field goes to the client together with the product. It is the
                ' same field that StopLicense later releases and GetUsageID hands to feature
                ' tracking.
                _runstatus = _client.StartLicense(handle, _productPRINOTEC2D, projectID, _usagePRINOTEC2D)
            Case VendorCode.BENTLEY_PRODUCT_ID.GEOTECHNICAL_SELECT
                _productGEOSELECT = product
                _runstatus = _client.StartLicense(handle, _productGEOSELECT, projectID, _usageGEOSELECT)
            Case VendorCode.BENTLEY_PRODUCT_ID.SVDESIGNER
                _productSVDESIGNER = product
                _runstatus = _client.StartLicense(handle, _productSVDESIGNER, projectID, _usageSVDESIGNER)
            Case VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_2D_LE, VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_3D_LE
                _productPLAXISLE = product
                _runstatus = _client.StartLicense(handle, _productPLAXISLE, projectID, _usagePLAXISLE)
        End Select
        ' A refused start keeps no product, so only a granted licence counts as licensed.
        If _runstatus <> CType(1001, LicenseRunStatus) AndAlso _runstatus <> CType(1002, LicenseRunStatus) Then
            ' Each Is comparison clears a slot only when it holds this call's instance, so grants
            ' held by other families stay put. Example: a refused SVDESIGNER start empties
            ' _productSVDESIGNER but leaves a granted GEOSELECT in place.
            If _productPRINOTEC2D Is product Then _productPRINOTEC2D = Nothing
            If _productGEOSELECT Is product Then _productGEOSELECT = Nothing
            If _productSVDESIGNER Is product Then _productSVDESIGNER = Nothing
            If _productPLAXISLE Is product Then _productPLAXISLE = Nothing
        End If

        ' Every start is logged, granted or not, with both the enum name and the numeric code.
        NLog.LogManager.GetCurrentClassLogger.Info("Starting license for """ & VendorCode.BentleyProductName(productID, GlobalSettings.SYMENIA_SOFTWARE.NULL, False) & """ {" & productID & "} returned status " & System.Enum.GetName(GetType(LicenseRunStatus), _runstatus) & " {" & _runstatus & "}")

        ' Stays 0 unless the start was granted, so a refused start also resets that family's
        ' stored type to 0.
        Dim type As LicenseType = CInt(0)
        If _runstatus = CType(1001, LicenseRunStatus) OrElse _runstatus = CType(1002, LicenseRunStatus) Then
            type = _client.GetLicenseType(productID, GlobalSettings.SoftwareVersion, "")
            NLog.LogManager.GetCurrentClassLogger.Info("License type for """ & VendorCode.BentleyProductName(productID, GlobalSettings.SYMENIA_SOFTWARE.NULL, False) & """ {" & productID & "} detected as " & System.Enum.GetName(GetType(LicenseType), type) & " {" & type & "}")
        End If

        ' Only the exact PRINOTEC_2D ID updates the PRINOTEC type. The advanced, ultimate and 3D
        ' IDs share that product slot but leave its stored type unchanged.
        Select Case productID
            Case VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_2D
                _licenseTypePRINOTEC2D = type
            Case VendorCode.BENTLEY_PRODUCT_ID.GEOTECHNICAL_SELECT
                _licenseTypeGEOSELECT = type
            Case VendorCode.BENTLEY_PRODUCT_ID.SVDESIGNER
                _licenseTypeSVDESIGNER = type
            Case VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_2D_LE, VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_3D_LE
                _licenseTypePLAXISLE = type
        End Select

        ' Callers get the raw code; 1001 and 1002 are the values this method itself treats as
        ' granted.
        Return _runstatus
    End Function

    ''' <summary>
    ''' Only the GEOSELECT, SVDESIGNER and LE slots are consulted, so a granted PRINOTEC product on
    ''' its own yields False.
    ''' </summary>
    Public Shared Function AreAnyProductsLicensed() As Boolean
        If _productGEOSELECT IsNot Nothing Then
            Return True
        ElseIf _productSVDESIGNER IsNot Nothing Then
            Return True
        ElseIf _productPLAXISLE IsNot Nothing Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Compares the stored product's Id with the requested ID because the LE slot is shared.
    ''' Example: after starting PRINOTEC_2D_LE, asking about PRINOTEC_3D_LE returns False. IDs
    ''' outside the three families, including every PRINOTEC ID, return False.
    ''' </summary>
    Public Shared Function IsProductLicensed(productID As VendorCode.BENTLEY_PRODUCT_ID) As Boolean
        Select Case productID
            Case VendorCode.BENTLEY_PRODUCT_ID.GEOTECHNICAL_SELECT
                Return _productGEOSELECT IsNot Nothing AndAlso _productGEOSELECT.Id = productID
            Case VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_2D_LE, VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_3D_LE
                Return _productPLAXISLE IsNot Nothing AndAlso _productPLAXISLE.Id = productID
            Case VendorCode.BENTLEY_PRODUCT_ID.SVDESIGNER
                Return _productSVDESIGNER IsNot Nothing AndAlso _productSVDESIGNER.Id = productID
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Applies the same slot and Id checks as IsProductLicensed and then also requires a stored
    ''' licence type other than 2. Example: a granted SVDESIGNER whose reported type was 2 returns
    ''' False here but True from IsProductLicensed.
    ''' </summary>
    Public Shared Function IsCommercialProductLicense(productID As VendorCode.BENTLEY_PRODUCT_ID) As Boolean
        Select Case productID
            Case VendorCode.BENTLEY_PRODUCT_ID.GEOTECHNICAL_SELECT
                Return _productGEOSELECT IsNot Nothing AndAlso _productGEOSELECT.Id = productID AndAlso Not _licenseTypeGEOSELECT = CType(2, LicenseType)
            Case VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_2D_LE, VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_3D_LE
                Return _productPLAXISLE IsNot Nothing AndAlso _productPLAXISLE.Id = productID AndAlso Not _licenseTypePLAXISLE = CType(2, LicenseType)
            Case VendorCode.BENTLEY_PRODUCT_ID.SVDESIGNER
                Return _productSVDESIGNER IsNot Nothing AndAlso _productSVDESIGNER.Id = productID AndAlso Not _licenseTypeSVDESIGNER = CType(2, LicenseType)
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Maps each application code to the Id held in the slot it licenses under. The solver codes
    ''' map to the LE slot, RENLELOR to GEOSELECT and SVDESIGNER to its own slot. An empty slot
    ''' yields -1 converted to the enum, and any other application yields NULL.
    ''' </summary>
    Public Shared Function GetLicensedProductID(softwareID As GlobalSettings.SYMENIA_SOFTWARE, solver As GlobalSettings.SOLVER) As VendorCode.BENTLEY_PRODUCT_ID
        Select Case softwareID
            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, GlobalSettings.SYMENIA_SOFTWARE.EVNERA, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC
                Return If(_productPLAXISLE Is Nothing, -1, _productPLAXISLE.Id)
            Case GlobalSettings.SYMENIA_SOFTWARE.RENLELOR
                Return If(_productGEOSELECT Is Nothing, -1, _productGEOSELECT.Id)
            Case GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER
                Return If(_productSVDESIGNER Is Nothing, -1, _productSVDESIGNER.Id)
            Case Else
                Return VendorCode.BENTLEY_PRODUCT_ID.NULL
        End Select
    End Function

    Public Shared Function GetLicensedProductNameWithoutCopyright(softwareID As GlobalSettings.SYMENIA_SOFTWARE, solver As GlobalSettings.SOLVER) As String
        Return VendorCode.BentleyProductName(GetLicensedProductID(softwareID, solver), softwareID, False)
    End Function

    ''' <summary>
    ''' Depends only on whether the GEOSELECT slot currently holds a granted product.
    ''' </summary>
    Public Shared Function GetGSEStatusText() As String
        If _productGEOSELECT Is Nothing Then
            Return "(GSE DISABLED)"
        End If
        Return "(GSE ENABLED)"
    End Function

    ''' <summary>
    ''' Releases one family. The slot and usage are cleared even when no usage was held or the
    ''' client reports failure, so a later StartLicense begins clean. When no usage was held, ret
    ''' stays False and the failure line is logged. For the PRINOTEC family only the exact
    ''' PRINOTEC_2D ID matches a case; other PRINOTEC IDs only log failure.
    ''' </summary>
    Public Shared Function StopLicense(productID As VendorCode.BENTLEY_PRODUCT_ID) As Boolean
        Dim ret As Boolean = False
        Select Case productID
            Case VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_2D
                If _usagePRINOTEC2D <> Guid.Empty Then
                    ret = _client.StopLicense(_usagePRINOTEC2D)
                End If
                _usagePRINOTEC2D = Guid.Empty
                _productPRINOTEC2D = Nothing
            Case VendorCode.BENTLEY_PRODUCT_ID.GEOTECHNICAL_SELECT
                If _usageGEOSELECT <> Guid.Empty Then
                    ret = _client.StopLicense(_usageGEOSELECT)
                End If
                _usageGEOSELECT = Guid.Empty
                _productGEOSELECT = Nothing
            Case VendorCode.BENTLEY_PRODUCT_ID.SVDESIGNER
                If _usageSVDESIGNER <> Guid.Empty Then
                    ret = _client.StopLicense(_usageSVDESIGNER)
                End If
                _usageSVDESIGNER = Guid.Empty
                _productSVDESIGNER = Nothing
            Case VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_2D_LE, VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_3D_LE
                If _usagePLAXISLE <> Guid.Empty Then
                    ret = _client.StopLicense(_usagePLAXISLE)
                End If
                _usagePLAXISLE = Guid.Empty
                _productPLAXISLE = Nothing
        End Select

        If ret Then
            NLog.LogManager.GetCurrentClassLogger.Info("Stopping license for """ & VendorCode.BentleyProductName(productID, GlobalSettings.SYMENIA_SOFTWARE.NULL, False) & """ {" & productID & "} successful")
        Else
            NLog.LogManager.GetCurrentClassLogger.Info("Stopping license for """ & VendorCode.BentleyProductName(productID, GlobalSettings.SYMENIA_SOFTWARE.NULL, False) & """ {" & productID & "} returned failure code")
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Releases the families in a fixed order and clears every slot and usage whatever the outcome.
    ''' Because ret is combined with AndAlso, after one client stop returns False the remaining
    ''' client StopLicense calls are not made, but their fields are still reset. With no usage held
    ''' it returns True without touching _client.
    ''' </summary>
    Public Shared Function StopAllLicenses() As Boolean
        Dim ret As Boolean = True
        If _usagePRINOTEC2D <> Guid.Empty Then
            ret = ret AndAlso _client.StopLicense(_usagePRINOTEC2D)
        End If
        _usagePRINOTEC2D = Guid.Empty
        _productPRINOTEC2D = Nothing


        If _usageGEOSELECT <> Guid.Empty Then
            ret = ret AndAlso _client.StopLicense(_usageGEOSELECT)
        End If
        _usageGEOSELECT = Guid.Empty
        _productGEOSELECT = Nothing


        If _usageSVDESIGNER <> Guid.Empty Then
            ret = ret AndAlso _client.StopLicense(_usageSVDESIGNER)
        End If
        _usageSVDESIGNER = Guid.Empty
        _productSVDESIGNER = Nothing


        If _usagePLAXISLE <> Guid.Empty Then
            ret = ret AndAlso _client.StopLicense(_usagePLAXISLE)
        End If
        _usagePLAXISLE = Guid.Empty
        _productPLAXISLE = Nothing
        Return ret
    End Function

    ''' <summary>
    ''' Attached by StartMonitoring. Only event ID 3 acts: the lost-connection text with the
    ''' client's data string appended is logged as an error and shown in a modal dialog. Every other
    ''' ID returns without logging, although the message is built first for every event.
    ''' </summary>
    Private Shared Sub ClientEventHandler(eventID As Integer, data As String)
        Dim message = "Connection with the Licensing Server has been lost." & Environment.NewLine & "Continued use of this product may cause product usage in excess of the limits set by your administrator." & Environment.NewLine & "It is recommended that you save the model and restart the program to obtain a new license." & Environment.NewLine & Environment.NewLine & data
        Select Case eventID
            Case 3
                NLog.LogManager.GetCurrentClassLogger.Error(message)
                MessageBox.Show(message, "PRINOTEC LE License", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Case Else
                Return
        End Select
    End Sub
#End Region

    Private Shared Sub WarnDevelopersAboutFeatureTrackingWithoutALicense()
    End Sub

    ''' <summary>
    ''' The MarkFeature overloads differ only in carrying zero, one or two sub-key pairs, each value
    ''' being either an enum translated through BentleyFeatureSubKeyValue or a raw string. The
    ''' timestamp defaults to UtcNow. The feature is built through _client before the usage is
    ''' resolved, and an empty usage ends the call without sending anything.
    ''' </summary>
    Public Shared Sub MarkFeature(model As XMLFile, f As VendorCode.BENTLEY_FEATURE, Optional dt As DateTime? = Nothing)
        If dt Is Nothing Then dt = Date.UtcNow

        Dim feature As Feature = New Feature(VendorCode.BentleyFeatureGUID(f), _client.CreateFeatureUserData(), dt)
        Dim usageID As Guid = GetUsageID(model, f)
        If usageID = Guid.Empty Then
            WarnDevelopersAboutFeatureTrackingWithoutALicense()
            Return
        End If
        MarkFeatureHelper(usageID, feature)
    End Sub
    ''' <summary>
    ''' The single enum value is translated before the usage check, so the translation runs even
    ''' when tracking is then skipped.
    ''' </summary>
    Public Shared Sub MarkFeature(model As XMLFile, f As VendorCode.BENTLEY_FEATURE, key As VendorCode.BENTLEY_FEATURE_SUBKEY, value As VendorCode.BENTLEY_FEATURE_SUBKEY_VALUE, Optional dt As DateTime? = Nothing)
        If dt Is Nothing Then dt = Date.UtcNow

        Dim feature As Feature = New Feature(VendorCode.BentleyFeatureGUID(f), _client.CreateFeatureUserData(), dt)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key), VendorCode.BentleyFeatureSubKeyValue(value))
        Dim usageID As Guid = GetUsageID(model, f)
        If usageID = Guid.Empty Then
            WarnDevelopersAboutFeatureTrackingWithoutALicense()
            Return
        End If
        MarkFeatureHelper(usageID, feature)
    End Sub
    ''' <summary>
    ''' The string value is attached exactly as given, with no translation.
    ''' </summary>
    Public Shared Sub MarkFeature(model As XMLFile, f As VendorCode.BENTLEY_FEATURE, key As VendorCode.BENTLEY_FEATURE_SUBKEY, value As String, Optional dt As DateTime? = Nothing)
        If dt Is Nothing Then dt = Date.UtcNow

        Dim feature As Feature = New Feature(VendorCode.BentleyFeatureGUID(f), _client.CreateFeatureUserData(), dt)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key), value)
        Dim usageID As Guid = GetUsageID(model, f)
        If usageID = Guid.Empty Then
            WarnDevelopersAboutFeatureTrackingWithoutALicense()
            Return
        End If
        MarkFeatureHelper(usageID, feature)
    End Sub
    ''' <summary>
    ''' The pairs are added in argument order, key1 before key2, both as translated enum values.
    ''' </summary>
    Public Shared Sub MarkFeature(model As XMLFile, f As VendorCode.BENTLEY_FEATURE, key1 As VendorCode.BENTLEY_FEATURE_SUBKEY, value1 As VendorCode.BENTLEY_FEATURE_SUBKEY_VALUE, key2 As VendorCode.BENTLEY_FEATURE_SUBKEY, value2 As VendorCode.BENTLEY_FEATURE_SUBKEY_VALUE, Optional dt As DateTime? = Nothing)
        If dt Is Nothing Then dt = Date.UtcNow

        Dim feature As Feature = New Feature(VendorCode.BentleyFeatureGUID(f), _client.CreateFeatureUserData(), dt)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key1), VendorCode.BentleyFeatureSubKeyValue(value1))
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key2), VendorCode.BentleyFeatureSubKeyValue(value2))
        Dim usageID As Guid = GetUsageID(model, f)
        If usageID = Guid.Empty Then
            WarnDevelopersAboutFeatureTrackingWithoutALicense()
            Return
        End If
        MarkFeatureHelper(usageID, feature)
    End Sub
    ''' <summary>
    ''' The first value is a raw string and the second a translated enum; otherwise this matches the
    ''' other two-pair overloads.
    ''' </summary>
    Public Shared Sub MarkFeature(model As XMLFile, f As VendorCode.BENTLEY_FEATURE, key1 As VendorCode.BENTLEY_FEATURE_SUBKEY, value1 As String, key2 As VendorCode.BENTLEY_FEATURE_SUBKEY, value2 As VendorCode.BENTLEY_FEATURE_SUBKEY_VALUE, Optional dt As DateTime? = Nothing)
        If dt Is Nothing Then dt = Date.UtcNow

        Dim feature As Feature = New Feature(VendorCode.BentleyFeatureGUID(f), _client.CreateFeatureUserData(), dt)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key1), value1)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key2), VendorCode.BentleyFeatureSubKeyValue(value2))
        Dim usageID As Guid = GetUsageID(model, f)
        If usageID = Guid.Empty Then
            WarnDevelopersAboutFeatureTrackingWithoutALicense()
            Return
        End If
        MarkFeatureHelper(usageID, feature)
    End Sub
    ''' <summary>
    ''' The first value is a translated enum and the second a raw string.
    ''' </summary>
    Public Shared Sub MarkFeature(model As XMLFile, f As VendorCode.BENTLEY_FEATURE, key1 As VendorCode.BENTLEY_FEATURE_SUBKEY, value1 As VendorCode.BENTLEY_FEATURE_SUBKEY_VALUE, key2 As VendorCode.BENTLEY_FEATURE_SUBKEY, value2 As String, Optional dt As DateTime? = Nothing)
        If dt Is Nothing Then dt = Date.UtcNow

        Dim feature As Feature = New Feature(VendorCode.BentleyFeatureGUID(f), _client.CreateFeatureUserData(), dt)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key1), VendorCode.BentleyFeatureSubKeyValue(value1))
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key2), value2)
        Dim usageID As Guid = GetUsageID(model, f)
        If usageID = Guid.Empty Then
            WarnDevelopersAboutFeatureTrackingWithoutALicense()
            Return
        End If
        MarkFeatureHelper(usageID, feature)
    End Sub
    ''' <summary>
    ''' Both values are attached as raw strings.
    ''' </summary>
    Public Shared Sub MarkFeature(model As XMLFile, f As VendorCode.BENTLEY_FEATURE, key1 As VendorCode.BENTLEY_FEATURE_SUBKEY, value1 As String, key2 As VendorCode.BENTLEY_FEATURE_SUBKEY, value2 As String, Optional dt As DateTime? = Nothing)
        If dt Is Nothing Then dt = Date.UtcNow

        Dim feature As Feature = New Feature(VendorCode.BentleyFeatureGUID(f), _client.CreateFeatureUserData(), dt)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key1), value1)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key2), value2)
        Dim usageID As Guid = GetUsageID(model, f)
        If usageID = Guid.Empty Then
            WarnDevelopersAboutFeatureTrackingWithoutALicense()
            Return
        End If
        MarkFeatureHelper(usageID, feature)
    End Sub

    ''' <summary>
    ''' A LicenseClientException is logged at Info level with the usage ID, and the dialog appears
    ''' only if more than 60 seconds have passed since the last one. Example: after a first dialog
    ''' at time t, failures at t+30 and t+70 show a dialog only at t+70; the t+30 failure is only
    ''' logged. Other exception types are not caught here.
    ''' </summary>
    Private Shared Sub MarkFeatureHelper(usageID As Guid, feature As Feature)
        Try
            _client.MarkFeature(usageID, feature)
        Catch e As LicenseClientException
            Dim message As String = "Invalid usage ID """ & usageID.ToString() & """ (" & e.Message & ")"
            NLog.LogManager.GetCurrentClassLogger.Info(message)
            If DateTime.Now.Subtract(_licenseLostTimer).TotalSeconds > 60 Then
                MessageBox.Show("CONNECTION Client license appears to have been lost! Please save your model as soon as possible, to avoid data loss." & Environment.NewLine & Environment.NewLine & "You will need to restart your software to reconnect to your license.", "Licensing Connection Issue", MessageBoxButtons.OK, MessageBoxIcon.Error)
                _licenseLostTimer = DateTime.Now
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The StartFeature overloads mirror MarkFeature but always stamp UtcNow. They return the
    ''' client's instance ID, or -1 when no usage is held or the client throws. That value is what
    ''' StopFeature expects.
    ''' </summary>
    Public Shared Function StartFeature(model As XMLFile, f As VendorCode.BENTLEY_FEATURE) As Long
        Dim feature As Feature = New Feature(VendorCode.BentleyFeatureGUID(f), _client.CreateFeatureUserData(), Date.UtcNow)
        Dim usageID As Guid = GetUsageID(model, f)
        If usageID = Guid.Empty Then
            WarnDevelopersAboutFeatureTrackingWithoutALicense()
            Return -1
        End If
        Return StartFeatureHelper(usageID, feature)
    End Function
    Public Shared Function StartFeature(model As XMLFile, f As VendorCode.BENTLEY_FEATURE, key As VendorCode.BENTLEY_FEATURE_SUBKEY, value As VendorCode.BENTLEY_FEATURE_SUBKEY_VALUE) As Long
        Dim feature As Feature = New Feature(VendorCode.BentleyFeatureGUID(f), _client.CreateFeatureUserData(), Date.UtcNow)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key), VendorCode.BentleyFeatureSubKeyValue(value))
        Dim usageID As Guid = GetUsageID(model, f)
        If usageID = Guid.Empty Then
            WarnDevelopersAboutFeatureTrackingWithoutALicense()
            Return -1
        End If
        Return StartFeatureHelper(usageID, feature)
    End Function
    Public Shared Function StartFeature(model As XMLFile, f As VendorCode.BENTLEY_FEATURE, key As VendorCode.BENTLEY_FEATURE_SUBKEY, value As String) As Long
        Dim feature As Feature = New Feature(VendorCode.BentleyFeatureGUID(f), _client.CreateFeatureUserData(), Date.UtcNow)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key), value)
        Dim usageID As Guid = GetUsageID(model, f)
        If usageID = Guid.Empty Then
            WarnDevelopersAboutFeatureTrackingWithoutALicense()
            Return -1
        End If
        Return StartFeatureHelper(usageID, feature)
    End Function
    Public Shared Function StartFeature(model As XMLFile, f As VendorCode.BENTLEY_FEATURE, key1 As VendorCode.BENTLEY_FEATURE_SUBKEY, value1 As VendorCode.BENTLEY_FEATURE_SUBKEY_VALUE, key2 As VendorCode.BENTLEY_FEATURE_SUBKEY, value2 As VendorCode.BENTLEY_FEATURE_SUBKEY_VALUE) As Long
        Dim feature As Feature = New Feature(VendorCode.BentleyFeatureGUID(f), _client.CreateFeatureUserData(), Date.UtcNow)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key1), VendorCode.BentleyFeatureSubKeyValue(value1))
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key2), VendorCode.BentleyFeatureSubKeyValue(value2))
        Dim usageID As Guid = GetUsageID(model, f)
        If usageID = Guid.Empty Then
            WarnDevelopersAboutFeatureTrackingWithoutALicense()
            Return -1
        End If
        Return StartFeatureHelper(usageID, feature)
    End Function
    Public Shared Function StartFeature(model As XMLFile, f As VendorCode.BENTLEY_FEATURE, key1 As VendorCode.BENTLEY_FEATURE_SUBKEY, value1 As String, key2 As VendorCode.BENTLEY_FEATURE_SUBKEY, value2 As VendorCode.BENTLEY_FEATURE_SUBKEY_VALUE) As Long
        Dim feature As Feature = New Feature(VendorCode.BentleyFeatureGUID(f), _client.CreateFeatureUserData(), Date.UtcNow)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key1), value1)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key2), VendorCode.BentleyFeatureSubKeyValue(value2))
        Dim usageID As Guid = GetUsageID(model, f)
        If usageID = Guid.Empty Then
            WarnDevelopersAboutFeatureTrackingWithoutALicense()
            Return -1
        End If
        Return StartFeatureHelper(usageID, feature)
    End Function
    Public Shared Function StartFeature(model As XMLFile, f As VendorCode.BENTLEY_FEATURE, key1 As VendorCode.BENTLEY_FEATURE_SUBKEY, value1 As VendorCode.BENTLEY_FEATURE_SUBKEY_VALUE, key2 As VendorCode.BENTLEY_FEATURE_SUBKEY, value2 As String) As Long
        Dim feature As Feature = New Feature(VendorCode.BentleyFeatureGUID(f), _client.CreateFeatureUserData(), Date.UtcNow)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key1), VendorCode.BentleyFeatureSubKeyValue(value1))
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key2), value2)
        Dim usageID As Guid = GetUsageID(model, f)
        If usageID = Guid.Empty Then
            WarnDevelopersAboutFeatureTrackingWithoutALicense()
            Return -1
        End If
        Return StartFeatureHelper(usageID, feature)
    End Function
    Public Shared Function StartFeature(model As XMLFile, f As VendorCode.BENTLEY_FEATURE, key1 As VendorCode.BENTLEY_FEATURE_SUBKEY, value1 As String, key2 As VendorCode.BENTLEY_FEATURE_SUBKEY, value2 As String) As Long
        Dim feature As Feature = New Feature(VendorCode.BentleyFeatureGUID(f), _client.CreateFeatureUserData(), Date.UtcNow)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key1), value1)
        feature.UserData.AddFeatureUserData(VendorCode.BentleyFeatureSubKey(key2), value2)
        Dim usageID As Guid = GetUsageID(model, f)
        If usageID = Guid.Empty Then
            WarnDevelopersAboutFeatureTrackingWithoutALicense()
            Return -1
        End If
        Return StartFeatureHelper(usageID, feature)
    End Function

    ''' <summary>
    ''' Uses the same catch and 60-second throttle as MarkFeatureHelper and shares its timer, so a
    ''' dialog from either helper suppresses the other's for that period. Returning -1 lets
    ''' StopFeature recognise the failed start.
    ''' </summary>
    Private Shared Function StartFeatureHelper(usageID As Guid, feature As Feature) As Long
        Try
            Return _client.StartFeature(usageID, feature)
        Catch e As LicenseClientException
            Dim message As String = "Invalid usage ID """ & usageID.ToString() & """ (" & e.Message & ")"
            NLog.LogManager.GetCurrentClassLogger.Info(message)
            If DateTime.Now.Subtract(_licenseLostTimer).TotalSeconds > 60 Then
                MessageBox.Show("CONNECTION Client license appears to have been lost! Please save your model as soon as possible, to avoid data loss." & Environment.NewLine & Environment.NewLine & "You will need to restart your software to reconnect to your license.", "Licensing Connection Issue", MessageBoxButtons.OK, MessageBoxIcon.Error)
                _licenseLostTimer = DateTime.Now
            End If
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Ends a feature begun by StartFeature. Negative IDs, as returned by a skipped or failed
    ''' start, end here without calling the client.
    ''' </summary>
    Public Shared Sub StopFeature(instanceID As Long)
        'this can happen if the feature was never started in the first place
        If instanceID < 0 Then
            WarnDevelopersAboutFeatureTrackingWithoutALicense()
            Return
        End If
        ' CType to UInteger throws OverflowException for values above UInteger.MaxValue.
        _client.EndFeature(CType(instanceID, UInteger))
    End Sub

    ''' <summary>
    ''' Picks the application code that a model's feature counts against and passes it to the
    ''' overload below. The checks run in order: no model gives NULL, a LanroRenProject gives
    ''' SVDESIGNER, and running as RENLELOR gives RENLELOR. Only then is the model treated as a
    ''' LanroRenModel.
    ''' </summary>
    Private Shared Function GetUsageID(model As XMLFile, f As VendorCode.BENTLEY_FEATURE) As Guid
        If model Is Nothing Then Return GetUsageID(GlobalSettings.SYMENIA_SOFTWARE.NULL, False, f)
        If TypeOf model Is SYMENIA.Model.LanroRenProject Then Return GetUsageID(GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER, False, f)
        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.RENLELOR Then Return GetUsageID(GlobalSettings.SYMENIA_SOFTWARE.RENLELOR, False, f)

        ' This is an implicit conversion, so any other XMLFile type reaching this line raises
        ' InvalidCastException.
        Dim mod3D As SYMENIA.Model.LanroRenModel = model
        ' This flag goes to the overload below as isEnviroModel. Within this method it also forces
        ' SVFLUX when the process list holds more than one entry.
        Dim isFlexPDEModel As Boolean = (mod3D.SelectedSolver = GlobalSettings.SOLVER.FlexPDE)
        If mod3D.svFEModelDataSource IsNot Nothing Then
            ' For software ID 0 or ACUMESH_BACKEND, a slope back end counts as EVNERA first.
            ' Otherwise a single listed process is used as it is.
            If GlobalSettings.SoftwareID = 0 OrElse GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND Then
                'fe or be model
                If mod3D.svBEModelDataSource.SlopeBackEnd Then
                    Return GetUsageID(GlobalSettings.SYMENIA_SOFTWARE.EVNERA, isFlexPDEModel, f)
                End If
                If mod3D.svFEModelDataSource.ModelProcessDetailsList.Count = 1 Then
                    Return GetUsageID(mod3D.svFEModelDataSource.ModelProcessDetailsList(0), isFlexPDEModel, f)
                End If
                'more than 1 software -> use environmental codes
                If isFlexPDEModel Then Return GetUsageID(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, isFlexPDEModel, f)
                ' Keeps the last listed code other than SVFLUX and EVNERA. If there is none,
                ' SVFLUX is used when it was listed, and otherwise the first entry. Examples:
                ' {SVFLUX, SVHEAT, SVSOLID} gives SVSOLID, {SVFLUX, EVNERA} gives SVFLUX and
                ' {EVNERA, EVNERA} gives EVNERA.
                Dim isFlux As Boolean = False
                Dim iBuilderCode As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL
                For Each model_code As GlobalSettings.SYMENIA_SOFTWARE In mod3D.svFEModelDataSource.ModelProcessDetailsList
                    If model_code = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then isFlux = True
                    Select Case model_code
                        Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.EVNERA
                            Continue For 'these have been handled already
                        Case Else
                            iBuilderCode = model_code
                    End Select
                Next
                If Not iBuilderCode = GlobalSettings.SYMENIA_SOFTWARE.NULL Then
                    Return GetUsageID(iBuilderCode, isFlexPDEModel, f)
                ElseIf isFlux Then
                    Return GetUsageID(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, isFlexPDEModel, f)
                Else
                    Return GetUsageID(mod3D.svFEModelDataSource.ModelProcessDetailsList(0), isFlexPDEModel, f)
                End If
            ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER Then
                ' For SVMANAGER, the first listed process is used when the list exists and is
                ' non-empty; otherwise the running application's own ID is used.
                If mod3D.svFEModelDataSource.ModelProcessDetailsList IsNot Nothing AndAlso mod3D.svFEModelDataSource.ModelProcessDetailsList.Count > 0 Then
                    Return GetUsageID(mod3D.svFEModelDataSource.ModelProcessDetailsList(0), isFlexPDEModel, f)
                Else
                    Return GetUsageID(GlobalSettings.SoftwareID, isFlexPDEModel, f)
                End If
            Else
                ' Any other running application charges features to its own ID.
                Return GetUsageID(GlobalSettings.SoftwareID, isFlexPDEModel, f)
            End If
        Else
            'generic model
            Return GetUsageID(GlobalSettings.SoftwareID, isFlexPDEModel, f)
        End If
    End Function

    ''' <summary>
    ''' Decides by feature first and by software second. F0030, F0058 and F0093 always charge the
    ''' PRINOTEC usage. F0087 charges the SVDESIGNER usage only when the software is SVDESIGNER and
    ''' that usage is held, and otherwise charges PRINOTEC. Every other feature charges SVDESIGNER
    ''' for SVDESIGNER and the LE usage for all remaining codes, NULL included.
    ''' </summary>
    Private Shared Function GetUsageID(softwareID As GlobalSettings.SYMENIA_SOFTWARE, isEnviroModel As Boolean, f As VendorCode.BENTLEY_FEATURE) As Guid
        Select Case f
            Case VendorCode.BENTLEY_FEATURE.F0030, VendorCode.BENTLEY_FEATURE.F0058, VendorCode.BENTLEY_FEATURE.F0093
                Return _usagePRINOTEC2D
            Case VendorCode.BENTLEY_FEATURE.F0087
                If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER AndAlso Not _usageSVDESIGNER = Guid.Empty Then
                    Return _usageSVDESIGNER
                Else
                    Return _usagePRINOTEC2D
                End If
            Case Else
                Select Case softwareID
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, GlobalSettings.SYMENIA_SOFTWARE.EVNERA, GlobalSettings.SYMENIA_SOFTWARE.RENLELOR, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC
                        Return _usagePLAXISLE
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER
                        Return _usageSVDESIGNER
                    Case Else
                        Return _usagePLAXISLE
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Creates and subscribes the client only when none exists, so repeated calls neither replace
    ''' the client nor attach a second handler.
    ''' </summary>
    Public Shared Sub StartMonitoring()
        If _client Is Nothing Then
            _client = New Client
            AddHandler _client.OnGenericEvent, AddressOf ClientEventHandler
            _clientEvents = True
        End If
    End Sub

    Public Shared Sub StopMonitoring()
        ' Licences are stopped before the client is disposed because releasing them needs the
        ' client. A repeated call finds no usage and no client and only resets the field.
        StopAllLicenses()

        If _client IsNot Nothing Then
            If _clientEvents Then
                ' The Finally resets the flag even if detaching throws. In that case the exception
                ' still propagates, so Dispose and the reset to Nothing are not reached.
                Try
                    RemoveHandler _client.OnGenericEvent, AddressOf ClientEventHandler
                Finally
                    _clientEvents = False
                End Try
            End If
            _client.Dispose()
        End If
        _client = Nothing
    End Sub

    Public Shared Function IsDeveloperAuthorized() As Boolean
        Return False
    End Function


#Region "legacy code for SYMENIA-1085/SYMENIA-1319"
    ''' <summary>
    ''' Reversible character shift over an alphabet chosen by intBase: 0 returns the input
    ''' unchanged, 3 and 4 select their own tables, and any value other than 1 selects the general
    ''' table. Encryption starts at a random index into the password table and shifts each character
    ''' forward by the alphabet position of the next password character, wrapping around. It inserts
    ''' a tag character that records the start index. Because the start is random, encrypting the
    ''' same text twice usually gives different output. Empty input returns at once with an empty
    ''' result.
    ''' </summary>
    Public Shared Function LegacyEncryptKeyLegible(strFull As String, fEncrypt As Boolean, intBase As Integer) As String
        'modified to pass tests SYMENIA-1085
        Dim strError As Exception
        Dim strEncrypt As String
        Dim intCount As Integer
        Dim intPasscode As Integer
        Dim intFull As Integer
        Dim strStart As String
        Dim intStartTagPosition As Integer
        Dim strChar As String
        Dim strTWS_Letters As String
        Dim strPassword As String
        Dim intStarter As Integer
        strTWS_Letters = ""
        strPassword = ""
        LegacyEncryptKeyLegible = ""
        strEncrypt = ""
        If strFull = "" Then Exit Function
        If intBase = 0 Then 'bypass this function
            LegacyEncryptKeyLegible = strFull
            Exit Function
        Else
            If intBase = 1 Then
                'original
            ElseIf intBase = 3 Then
                'full keyboard symbols
                strTWS_Letters = "zxcvbnmlkjhgfdsaqwertyuiopPOIUQWERTYALSKJDHFGZMXNCBV1029384756. -/+()*&^%$#@!;:<>,[]{}\"
                strPassword = "98ERT4IHNEISIXZID381AQMBPVLCOXIDJF"
            ElseIf intBase = 4 Then
                'digits only
                strTWS_Letters = "0123456789"
                strPassword = "0123456789"
            Else
                strTWS_Letters = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz. -/+()*&^%$#@!;:<>,[]{}\"
                strPassword = "98ERT4IHNEISIXZID381AQMBPVLCOXIDJF"
            End If
            Try
                If fEncrypt Then
                    Randomize()
                    ' Rnd lies in [0, 1), so the product plus 1 rounds to an index from 1 to
                    ' password length plus 1. With the 10-entry digit table that is 1 to 11, and
                    ' 11 wraps to 1 at the first loop step.
                    intPasscode = (strPassword.Length * Rnd()) + 1
                    ' The tag is the alphabet character at the start index plus the position of
                    ' the password's first character, wrapped at most once. Decryption subtracts
                    ' that same first-character position to recover the start index.
                    intStartTagPosition = intPasscode + InStr(1, strTWS_Letters, Left(strPassword, 1))
                    If intStartTagPosition > Len(strTWS_Letters) Then intStartTagPosition = intStartTagPosition - Len(strTWS_Letters)
                    strStart = Mid(strTWS_Letters, intStartTagPosition, 1)
                    For intCount = 1 To Len(strFull)
                        intPasscode = intPasscode + 1
                        If intPasscode > Len(strPassword) Then intPasscode = 1
                        strChar = Mid(strFull, intCount, 1)
                        ' A character missing from the alphabet gets InStr position 0, so its
                        ' output depends only on the password character.
                        intFull = InStr(1, strTWS_Letters, strChar)
                        intStarter = InStr(1, strTWS_Letters, Mid(strPassword, intPasscode, 1))
                        ' Worked example with intBase 4, where both alphabet and password are the
                        ' digits and a digit's position is its value plus 1. With start index 3
                        ' the tag is "3", and "12" encrypts to "537": "1" (position 2) plus 4
                        ' gives "5", and "2" (position 3) plus 5 gives "7", with the tag inserted
                        ' before it.
                        intStartTagPosition = intFull + intStarter
                        If intStartTagPosition > Len((strTWS_Letters)) Then intStartTagPosition = intStartTagPosition - Len(strTWS_Letters)
                        ' CInt rounds halves to even, so input lengths 1, 2, 3 and 5 place the tag
                        ' at positions 1, 2, 3 and 3. The decrypt formula CInt((length-1)/2)+1
                        ' gives the same positions for the resulting output lengths 2, 3, 4 and 6.
                        If CInt(Len(strFull) / 2) + 1 = intCount Then
                            strEncrypt = strEncrypt & strStart
                        End If
                        strEncrypt = strEncrypt & Mid(strTWS_Letters, intStartTagPosition, 1)
                    Next
                Else
                    ' The start index comes from the tag character's position minus the first
                    ' password character's position, raised by the alphabet length when negative.
                    ' For "537" the tag "3" is at position 4, and 4 minus 1 gives 3.
                    intPasscode = InStr(1, strTWS_Letters, Mid(strFull, CInt((Len(strFull) - 1) / 2) + 1, 1)) - InStr(1, strTWS_Letters, Left(strPassword, 1))
                    If intPasscode < 0 Then intPasscode = intPasscode + Len(strTWS_Letters)
                    For intCount = 1 To Len(strFull)
                        intPasscode = intPasscode + 1
                        If intPasscode > Len(strPassword) Then intPasscode = 1
                        strChar = Mid(strFull, intCount, 1)
                        intFull = InStr(1, strTWS_Letters, strChar)
                        intStarter = InStr(1, strTWS_Letters, Mid(strPassword, intPasscode, 1))
                        intStartTagPosition = intFull - intStarter
                        ' Positions are 1-based, so zero and below wrap. In the "537" example the
                        ' tag step computes 4 minus 5, giving -1, which wraps to 9 and is then
                        ' discarded.
                        If intStartTagPosition <= 0 Then intStartTagPosition = intStartTagPosition + Len(strTWS_Letters)
                        ' At the tag's index the password index steps back so the next real
                        ' character reuses the entry the encrypt side used. The tag produces no
                        ' output, so "537" decrypts to "12".
                        If intCount = CInt((Len(strFull) - 1) / 2) + 1 Then
                            intPasscode = intPasscode - 1
                        Else
                            strEncrypt = strEncrypt & Mid(strTWS_Letters, intStartTagPosition, 1)
                        End If
                    Next
                End If
                LegacyEncryptKeyLegible = strEncrypt
            Catch strError
                ' Any failure reapplies the user's language to translate the dialog title, shows
                ' the exception text, and returns whatever output was built before the failure.
                GlobalSettings.Language.SetLanguage(GlobalSettings.SYMENIA_Config.UserLanguage)
                MessageBox.Show(strError.ToString, GlobalSettings.Language.Translate("TR_LicensingCriteria", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                LegacyEncryptKeyLegible = strEncrypt
                Exit Function
            End Try
        End If
    End Function
#End Region
End Class
End Namespace
