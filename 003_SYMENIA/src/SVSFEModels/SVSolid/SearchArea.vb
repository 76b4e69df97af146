' Keeps the search box stored in the solid model settings usable before analysis.
' Set_Default_SearchArea copies the model boundary into the six search fields. ValidateSearchArea
' either fills an unset box that way or checks a box against that boundary. The two-argument
' overload reads the stored fields and hands them to the eight-argument overload, which does the
' actual comparisons. Nothing is held here: all reads and writes go to
' svDataSource.GlobalModelSettings.SolidModelSettings, and message boxes appear only when
' ShowMessage is True.
Imports SYMENIA.SVSFEModels.EvneRa.Common

Namespace SVSFEModels.SVSolid
Public Class SearchArea
    ''' <summary>
    ''' Overwrites all six stored search coordinates with the model boundary. It relies on
    ''' GetTrueModelBoundary filling its six arguments in place, the same way the eight-argument
    ''' ValidateSearchArea uses it with locals. There is no failing path, so the result is always
    ''' True.
    ''' </summary>
    Public Shared Function Set_Default_SearchArea(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
        svDataSource.GetTrueModelBoundary(svDataSource.GlobalModelSettings.SolidModelSettings.sngSearchMinx, svDataSource.GlobalModelSettings.SolidModelSettings.sngSearchMaxx, _
                                            svDataSource.GlobalModelSettings.SolidModelSettings.sngSearchMiny, svDataSource.GlobalModelSettings.SolidModelSettings.sngSearchMaxy, _
                                            svDataSource.GlobalModelSettings.SolidModelSettings.sngSearchMinz, svDataSource.GlobalModelSettings.SolidModelSettings.sngSearchMaxz, _
                                                False) 'ignore water contour when setting default boundary.
        ' Outside a three-dimensional system the z range is pinned to 0..1, so the box keeps a
        ' nonzero z extent; the validator does not look at z there.
        If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            svDataSource.GlobalModelSettings.SolidModelSettings.sngSearchMinz = 0
            svDataSource.GlobalModelSettings.SolidModelSettings.sngSearchMaxz = 1
        End If
        Return True
    End Function


    ''' <summary>
    ''' Validates the box currently stored in the settings. This call can change the settings,
    ''' because an unset box is replaced by the default before True is returned.
    ''' </summary>
    Public Shared Function ValidateSearchArea(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal ShowMessage As Boolean) As Boolean
        Dim searchMinx, searchMiny, searchMinz As Double
        Dim searchMaxx, searchMaxy, searchMaxz As Double
        searchMinx = svDataSource.GlobalModelSettings.SolidModelSettings.sngSearchMinx
        searchMiny = svDataSource.GlobalModelSettings.SolidModelSettings.sngSearchMiny
        searchMinz = svDataSource.GlobalModelSettings.SolidModelSettings.sngSearchMinz
        searchMaxx = svDataSource.GlobalModelSettings.SolidModelSettings.sngSearchMaxx
        searchMaxy = svDataSource.GlobalModelSettings.SolidModelSettings.sngSearchMaxy
        searchMaxz = svDataSource.GlobalModelSettings.SolidModelSettings.sngSearchMaxz
        ' All six exactly 0 is what fresh Double fields hold, so the box is taken as unset and is
        ' accepted without any boundary check. A box with even one nonzero coordinate goes through
        ' the full validation instead.
        If (searchMinx = 0 AndAlso searchMiny = 0 AndAlso searchMinz = 0 AndAlso searchMaxx = 0 AndAlso searchMaxy = 0 AndAlso searchMaxz = 0) Then
            SearchArea.Set_Default_SearchArea(svDataSource)
            Return True
        End If
        ' Arguments are passed as min then max per axis, matching x0,x1, y0,y1, z0,z1 of the
        ' overload.
        Return ValidateSearchArea(svDataSource, ShowMessage, searchMinx, searchMaxx, searchMiny, searchMaxy, searchMinz, searchMaxz)
    End Function

    ''' <summary>
    ''' Checks the box axis by axis in a fixed order and returns False at the first failure, showing
    ''' one exclamation message when ShowMessage is True. Each axis needs min &lt; max and must
    ''' overlap the model boundary rather than lie inside it. With a boundary x of 0..100, x0=90 and
    ''' x1=150 pass, x0=100 fails on x0 &gt;= maxx, and x1=0 fails on minx &gt;= x1. Nothing is
    ''' written back to the settings.
    ''' </summary>
    Public Shared Function ValidateSearchArea(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal ShowMessage As Boolean, ByVal x0 As Double, _
                                        ByVal x1 As Double, ByVal y0 As Double, ByVal y1 As Double, ByVal z0 As Double, ByVal z1 As Double) As Boolean
        Dim minx, maxx, miny, maxy, minz, maxz As Double
        ' The boundary is fetched fresh on each call, so a box accepted earlier can fail after the
        ' model changes.
        svDataSource.GetTrueModelBoundary(minx, maxx, miny, maxy, minz, maxz, False) 'model boundary won't include water contour because water contour is not required to be inside mesh like meshtoland bound
        If (x0 >= x1) Then
            If ShowMessage Then
                MessageBox.Show(GlobalSettings.Language.Translate("RightXCoordinateMustBeGreaterThanTheLeftXCoordinate"), _
                                            GlobalSettings.Language.Translate("ErrorInInput"), MessageBoxButtons.OK, _
                                                MessageBoxIcon.Exclamation)
            End If
            Return False
        ElseIf (x0 >= maxx) Then
            If ShowMessage Then
                MessageBox.Show(GlobalSettings.Language.Translate("TheCoordinateMustBeBetweenTheSlopeBoundaries"), _
                                            GlobalSettings.Language.Translate("ErrorInInput"), MessageBoxButtons.OK, _
                                                MessageBoxIcon.Exclamation)
            End If
            Return False
        ElseIf (minx >= x1) Then
            If ShowMessage Then
                MessageBox.Show(GlobalSettings.Language.Translate("TheCoordinateMustBeBetweenTheSlopeBoundaries"), _
                                            GlobalSettings.Language.Translate("ErrorInInput"), MessageBoxButtons.OK, _
                                                MessageBoxIcon.Exclamation)
            End If
            Return False
        ElseIf (y0 >= y1) Then
            If ShowMessage Then
                MessageBox.Show(GlobalSettings.Language.Translate("TheCoordinateMustBeBetweenTheSlopeBoundaries"), _
                                            GlobalSettings.Language.Translate("ErrorInInput"), MessageBoxButtons.OK, _
                                                MessageBoxIcon.Exclamation)
            End If
            Return False
        ElseIf (y0 >= maxy) Then
            If ShowMessage Then
                MessageBox.Show(GlobalSettings.Language.Translate("TheCoordinateMustBeBetweenTheSlopeBoundaries"), _
                                            GlobalSettings.Language.Translate("ErrorInInput"), MessageBoxButtons.OK, _
                                                MessageBoxIcon.Exclamation)
            End If
            Return False
        ElseIf (miny >= y1) Then
            If ShowMessage Then
                MessageBox.Show(GlobalSettings.Language.Translate("TheCoordinateMustBeBetweenTheSlopeBoundaries"), _
                                            GlobalSettings.Language.Translate("ErrorInInput"), MessageBoxButtons.OK, _
                                                MessageBoxIcon.Exclamation)
            End If
            Return False
        End If

        ' z is compared only in a three-dimensional system; otherwise any z0 and z1 are accepted,
        ' even with z0 > z1.
        If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            If (z0 >= z1) Then
                If ShowMessage Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TheCoordinateMustBeBetweenTheSlopeBoundaries"), _
                                                GlobalSettings.Language.Translate("ErrorInInput"), MessageBoxButtons.OK, _
                                                    MessageBoxIcon.Exclamation)
                End If
                Return False
            ElseIf (z0 >= maxz) Then
                If ShowMessage Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TheCoordinateMustBeBetweenTheSlopeBoundaries"), _
                                                GlobalSettings.Language.Translate("ErrorInInput"), MessageBoxButtons.OK, _
                                                    MessageBoxIcon.Exclamation)
                End If
                Return False
            ElseIf (minz >= z1) Then
                If ShowMessage Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TheCoordinateMustBeBetweenTheSlopeBoundaries"), _
                                                GlobalSettings.Language.Translate("ErrorInInput"), MessageBoxButtons.OK, _
                                                    MessageBoxIcon.Exclamation)
                End If
                Return False
            End If
        End If

        Return True
    End Function

End Class
End Namespace
