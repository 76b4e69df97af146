' Fills in default boundary conditions for one region point when an active process has none, or
' has too few for the surface asked about, and then sets or clears that point's mesh boundary
' name. Legacy_AddMissingDefaultBCs checks each process in ModelProcessDetailsList and builds a
' default with the matching factory. It then passes that default to one of three
' Legacy_ResetBCsHelper overloads, which store it per surface in 3-D models or under surface -1
' otherwise. The factories choose values from the point index and SystemType. The number of
' processes that were reset decides what happens to the boundary name.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Dynamic
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports NLog
Imports SYMENIA.Prinotec
Imports SYMENIA.Shapefile
Imports SYMENIA.Utility
Imports SYMENIA.Utility.Iterator
Imports SYMENIA.Utility.Utility
Imports SYMENIA.Utility.XmlUtility
Imports SYMENIA.Utility._7ZipCompressUtility
Imports Utility = SYMENIA.Utility.Utility
Imports UTM = SYMENIA.Utility.UTMConversionUtility
Imports SYMENIA.Prinotec.Polygon

Namespace SVSFEModels


Partial Public Class SYMENIAFrontEndModelSource
    Inherits SYMENIADataSource

    ' <XmlArray("ModelProcessDetails_List")>
    ' <XmlArrayItem("ModelProcessDetailsList", GetType(GlobalSettings.SYMENIA_SOFTWARE))>
    ' Public ModelProcessDetailsList As ArrayList

    ' <XmlArray("Surfaces")>
    ' <XmlArrayItem("Surface", GetType(OneSurface))>
    ' Public SurfaceInfoList As List(Of OneSurface)

    Private Sub Legacy_AddMissingDefaultBCs(ByVal aPoint As OneRegionPoint, ByVal index As Integer, Optional ByVal surfaceIndex As Integer = -1)
        ' A non-negative surfaceIndex asks whether that surface slot is already filled. For
        ' example, a stored count of 2 with surfaceIndex 2 is at or below the index, so the
        ' process is reset.
        Dim fluxBC As GeneralDEF.BC_FLUX_HEAT_CHEM
        Dim solidBC As GeneralDEF.BC_SOLID
        Dim seismicBC As GeneralDEF.BC_SEISMIC
        Dim resetCount As Integer = 0
        Dim processCount As Integer = ModelProcessDetailsList.Count

        ' EVNERA adds no point BCs here, so it is left out of the count compared with resetCount
        ' below.
        If ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.EVNERA) Then
            processCount = processCount - 1
        End If

        If HasSVFlux() Then
            ' Each process block calls its factory again, so every process is handed its own new
            ' default object rather than one shared instance.
            fluxBC = Legacy_NewDefaultBC_Flux(index)
            Dim fluxCount As Integer = Legacy_GetPointBCCount(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, aPoint.Key)
            ' With surfaceIndex = -1 this only fires when the point has no BCs for this process,
            ' since no count is at or below -1.
            If fluxCount = 0 OrElse fluxCount <= surfaceIndex Then
                Legacy_ResetBCsHelper(aPoint, GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, fluxBC, surfaceIndex)
                ' resetCount records how many processes received defaults on this call. It is
                ' compared with processCount below.
                resetCount = resetCount + 1
            End If
        End If

        If HasChemFlux() Then
            fluxBC = Legacy_NewDefaultBC_Flux(index)
            Dim chemCount As Integer = Legacy_GetPointBCCount(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, aPoint.Key)
            If chemCount = 0 OrElse chemCount <= surfaceIndex Then
                Legacy_ResetBCsHelper(aPoint, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, fluxBC, surfaceIndex)
                resetCount = resetCount + 1
            End If
        End If

        If ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT) Then
            fluxBC = Legacy_NewDefaultBC_Flux(index)
            Dim heatCount As Integer = Legacy_GetPointBCCount(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, aPoint.Key)
            If heatCount = 0 OrElse heatCount <= surfaceIndex Then
                Legacy_ResetBCsHelper(aPoint, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, fluxBC, surfaceIndex)
                resetCount = resetCount + 1
            End If
        End If

        If ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW) Then
            fluxBC = Legacy_NewDefaultBC_Flux(index)
            Dim airCount As Integer = Legacy_GetPointBCCount(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, aPoint.Key)
            If airCount = 0 OrElse airCount <= surfaceIndex Then
                Legacy_ResetBCsHelper(aPoint, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, fluxBC, surfaceIndex)
                resetCount = resetCount + 1
            End If
        End If

        If ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID) Then
            ' blnFixSides is passed as False, so on the first branch X_S and Y_S get 81 rather
            ' than 82.
            solidBC = Legacy_NewDefaultBC_Solid(index, False)
            Dim solidCount As Integer = Legacy_GetSolidPointBCCount(aPoint.Key)
            If solidCount = 0 OrElse solidCount <= surfaceIndex Then
                Legacy_ResetBCsHelper(aPoint, solidBC, surfaceIndex)
                resetCount = resetCount + 1
            End If
        End If

        If ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC) Then
            seismicBC = Legacy_NewDefaultBC_Seimic(index, False)
            Dim seismicCount As Integer = Legacy_GetSeismicPointBCCount(aPoint.Key)
            If seismicCount = 0 OrElse seismicCount <= surfaceIndex Then
                Legacy_ResetBCsHelper(aPoint, seismicBC, surfaceIndex)
                resetCount = resetCount + 1
            End If
        End If

        ' resetCount > 0 stops a model whose only process is EVNERA (processCount 0) from
        ' matching 0 = 0. A full match means the point had no BCs for any counted process.
        If (resetCount > 0 AndAlso resetCount = processCount) OrElse GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(aPoint.Key).BoundaryName = "" Then
            ' Index 0 and both 1-D system types keep a boundary name: an empty one is replaced
            ' with a unique name, and an existing one is left alone. For every other point the
            ' name is cleared. For example, a point at index 3 in a THREE_DIMMENSION model that
            ' was reset for all counted processes ends with an empty name.
            If index = 0 OrElse SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V OrElse SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                If GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(aPoint.Key).BoundaryName = "" Then
                    GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(aPoint.Key).BoundaryName = GetUniqueBoundaryName()
                    Return
                End If
            Else
                GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(aPoint.Key).BoundaryName = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the heat, chemistry, flux and airflow default. BCType 2 is used for index 0 or either
    ''' 1-D system type, and BCType 5 for all other points. The same rule decides boundary naming in
    ''' Legacy_AddMissingDefaultBCs.
    ''' </summary>
    Private Function Legacy_NewDefaultBC_Flux(ByVal index As Integer) As GeneralDEF.BC_FLUX_HEAT_CHEM
        Dim newBC As New GeneralDEF.BC_FLUX_HEAT_CHEM()
        If index = 0 OrElse SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V OrElse SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
            newBC.BCType = 2
        Else
            newBC.BCType = 5
        End If
        Return newBC
    End Function

    ''' <summary>
    ''' Unlike the flux factory, only ONE_DIMENSION_V takes the first branch here; ONE_DIMENSION_H
    ''' is treated like any other system. The first branch sets both the S and P axes. The else
    ''' branch sets only the S axes to 0 and leaves the P fields as the constructor made them. The L
    ''' axes get 81 on both paths.
    ''' </summary>
    Private Function Legacy_NewDefaultBC_Solid(ByVal index As Integer, Optional ByVal blnFixSides As Boolean = False) As GeneralDEF.BC_SOLID
        Dim newBC As New GeneralDEF.BC_SOLID()
        If index = 0 OrElse SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
            ' blnFixSides changes only X_S and Y_S, from 81 to 82; Z_S stays 81.
            If blnFixSides Then
                newBC.BC_X_S = 82
                newBC.BC_Y_S = 82
            Else
                newBC.BC_X_S = 81
                newBC.BC_Y_S = 81
            End If
            newBC.BC_Z_S = 81
            newBC.BC_X_P = 81
            newBC.BC_Y_P = 81
            newBC.BC_Z_P = 81
        Else
            newBC.BC_X_S = 0
            newBC.BC_Y_S = 0
            newBC.BC_Z_S = 0
        End If
        newBC.BC_X_L = 81
        newBC.BC_Y_L = 81
        newBC.BC_Z_L = 81
        Return newBC
    End Function

    ''' <summary>
    ''' Uses the same branch rule and field values as Legacy_NewDefaultBC_Solid, applied to the
    ''' seismic type.
    ''' </summary>
    Private Function Legacy_NewDefaultBC_Seimic(ByVal index As Integer, Optional ByVal blnFixSides As Boolean = False) As GeneralDEF.BC_SEISMIC
        Dim newBC As New GeneralDEF.BC_SEISMIC()
        If index = 0 OrElse SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
            If blnFixSides Then
                newBC.BC_X_S = 82
                newBC.BC_Y_S = 82
            Else
                newBC.BC_X_S = 81
                newBC.BC_Y_S = 81
            End If
            newBC.BC_Z_S = 81
            newBC.BC_X_P = 81
            newBC.BC_Y_P = 81
            newBC.BC_Z_P = 81
        Else
            newBC.BC_X_S = 0
            newBC.BC_Y_S = 0
            newBC.BC_Z_S = 0
        End If
        newBC.BC_X_L = 81
        newBC.BC_Y_L = 81
        newBC.BC_Z_L = 81
        Return newBC
    End Function

    ''' <summary>
    ''' In a 3-D model with surfaces, surfaceIndex -1 or a point with no BCs for this process fills
    ''' every surface at once. Each surface gets its own clone, so the surfaces do not share one
    ''' object. Otherwise only the requested surface is written.
    ''' </summary>
    Private Sub Legacy_ResetBCsHelper(ByVal aPoint As OneRegionPoint, ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointBCs_Flux As GeneralDEF.BC_FLUX_HEAT_CHEM, ByVal surfaceIndex As Integer)
        If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso SurfaceInfoList.Count > 0 Then
            If surfaceIndex = -1 OrElse Legacy_GetPointBCCount(softwareID, aPoint.Key) = 0 Then
                For surfaceNo As Integer = 0 To SurfaceInfoList.Count - 1
                    ' Clone returns Object, so CType converts it back to the flux BC type that
                    ' Legacy_SetPointBC takes.
                    Legacy_SetPointBC(softwareID, aPoint.Key, surfaceNo, CType(pointBCs_Flux.Clone(), GeneralDEF.BC_FLUX_HEAT_CHEM))
                Next
                Return
            End If
            ' By this point surfaceIndex is not -1, so any other negative value, or one at or past
            ' the surface count, throws. For example, with 3 surfaces, surfaceIndex 3 throws.
            If surfaceIndex < 0 OrElse surfaceIndex >= SurfaceInfoList.Count Then
                Throw New Exception("Surface index out of range")
            End If
            ' On the single-surface path the passed object itself is handed on, without cloning.
            Legacy_SetPointBC(softwareID, aPoint.Key, surfaceIndex, pointBCs_Flux)
            Return
        End If
        ' Models that are not 3-D, or 3-D models with no surfaces, store the BC under surface -1
        ' whatever surfaceIndex was.
        Legacy_SetPointBC(softwareID, aPoint.Key, -1, pointBCs_Flux)
    End Sub

    ''' <summary>
    ''' Works like the flux overload, but uses the solid count and setter, so no process ID is
    ''' needed.
    ''' </summary>
    Private Sub Legacy_ResetBCsHelper(ByVal aPoint As OneRegionPoint, ByVal pointBCs_Solid As GeneralDEF.BC_SOLID, ByVal surfaceIndex As Integer)
        If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso SurfaceInfoList.Count > 0 Then
            ' A point with no solid BCs gets all surfaces filled, even when a single surfaceIndex
            ' was requested.
            If surfaceIndex = -1 OrElse Legacy_GetSolidPointBCCount(aPoint.Key) = 0 Then
                For surfaceNo As Integer = 0 To SurfaceInfoList.Count - 1
                    Legacy_SetSolidPointBC(aPoint.Key, surfaceNo, CType(pointBCs_Solid.Clone(), GeneralDEF.BC_SOLID))
                Next
                Return
            End If
            If surfaceIndex < 0 OrElse surfaceIndex >= SurfaceInfoList.Count Then
                Throw New Exception("Surface index out of range")
            End If
            Legacy_SetSolidPointBC(aPoint.Key, surfaceIndex, pointBCs_Solid)
            Return
        End If
        Legacy_SetSolidPointBC(aPoint.Key, -1, pointBCs_Solid)
    End Sub

    ''' <summary>
    ''' Works like the solid overload, but reads and writes seismic BCs through the seismic count
    ''' and setter.
    ''' </summary>
    Private Sub Legacy_ResetBCsHelper(ByVal aPoint As OneRegionPoint, ByVal pointBCs_Seismic As GeneralDEF.BC_SEISMIC, ByVal surfaceIndex As Integer)
        If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso SurfaceInfoList.Count > 0 Then
            If surfaceIndex = -1 OrElse Legacy_GetSeismicPointBCCount(aPoint.Key) = 0 Then
                For surfaceNo As Integer = 0 To SurfaceInfoList.Count - 1
                    Legacy_SetSeismicPointBC(aPoint.Key, surfaceNo, CType(pointBCs_Seismic.Clone(), GeneralDEF.BC_SEISMIC))
                Next
                Return
            End If
            ' Rejects a negative surfaceIndex other than -1, or one at or past
            ' SurfaceInfoList.Count, before writing a single surface.
            If surfaceIndex < 0 OrElse surfaceIndex >= SurfaceInfoList.Count Then
                Throw New Exception("Surface index out of range")
            End If
            Legacy_SetSeismicPointBC(aPoint.Key, surfaceIndex, pointBCs_Seismic)
            Return
        End If
        ' Outside 3-D models with surfaces, the seismic BC is stored under surface -1.
        Legacy_SetSeismicPointBC(aPoint.Key, -1, pointBCs_Seismic)
    End Sub

End Class
End Namespace
