Imports Xunit
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAAuthorization
Imports SYMENIA.FeatureTracking.Analysis

''' <summary>
''' Checks that, while license monitoring runs, starting a license for one product does not return
''' either of two given status codes, and that no product then reports as licensed. It also checks
''' that opening a blank model for feature tracking raises no exception, while starting a feature on
''' it returns a negative status. The Finally block stops monitoring whether or not an assertion
''' fails.
''' </summary>
Public Class LicensingTests

    <Fact>
    Public Sub LicenceIsRefusedAndFeatureMarkingOfAnOpenedModelGoesOnUnlicensed()
        LicenseManager.StartMonitoring()
        Try
            Dim status As Integer = LicenseManager.StartLicense(IntPtr.Zero, VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_2D_LE)
            Assert.NotEqual(1001, status)
            Assert.NotEqual(1002, status)
            Assert.False(LicenseManager.IsProductLicensed(VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_2D_LE))
            Assert.False(LicenseManager.AreAnyProductsLicensed())
            Assert.Equal(VendorCode.BENTLEY_PRODUCT_ID.NULL, LicenseManager.GetLicensedProductID(GlobalSettings.SYMENIA_SOFTWARE.RENLELOR, GlobalSettings.SOLVER.NONE))

            Dim model As New LanroRenModel()
            model.svFEModelDataSource = New SYMENIAFrontEndModelSource()
            Assert.Null(Record.Exception(Sub() FeatureTrackingHelper.OpenModelFeature(model)))
            Assert.True(LicenseManager.StartFeature(model, VendorCode.BENTLEY_FEATURE.F0030) < 0)
        Finally
            LicenseManager.StopMonitoring()
        End Try
    End Sub

End Class
