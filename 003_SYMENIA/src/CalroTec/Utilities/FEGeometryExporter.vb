' Collects geometry from a front-end model source into named layers of a DXF exporter and writes
' them to a file. The constructor chooses the file type, and only the DXF type creates an
' exporter, so for any other type every add helper and Export do nothing. Populate walks region
' entities first, then surface, slope and water-table entities, then internal boundary, mesh and
' crease line features, adding one layer per item. Export must follow Populate, because it writes
' only the layers gathered so far. Layers are never cleared, so a second Populate adds them again.
Imports SYMENIA.CalroTec.Exporters
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Utilities
	''' <summary>
	''' The assumption is that this class is constructed at the beginning of each function (meshgeneration/wtgenerationextracted/surfacesmoothing) call 
	''' The converter is a singleton to the thread basically
	''' </summary>
	''' <remarks></remarks>
	Public Class FEGeometryExporter

#Region "Member Variables"
		''' <summary>
		''' The constructor always overwrites this default; the value picks the branch taken by
		''' Export and every add helper.
		''' </summary>
		Private _fileType As GeometryNode.GEOMETRY_FILE_TYPE = GeometryNode.GEOMETRY_FILE_TYPE.DXF
		''' <summary>
		''' Stays Nothing for any type other than DXF, which is why each helper checks it before
		''' use.
		''' </summary>
		Private _dxfExporter As ExportDXFFile = Nothing
#End Region

#Region "Ctors"
		Public Sub New(fileType As GeometryNode.GEOMETRY_FILE_TYPE)
			_fileType = fileType

			Select Case _fileType
				Case GeometryNode.GEOMETRY_FILE_TYPE.DXF
					_dxfExporter = New ExportDXFFile
			End Select
		End Sub
#End Region

#Region "Public Methods"
		Public Sub Populate(feSrc As SYMENIAFrontEndModelSource)
			If feSrc IsNot Nothing Then
				'first region entity
				Dim regionEntities = feSrc.OriginalRegionEntities
				If regionEntities IsNot Nothing Then
					For Each regionEntity In regionEntities

						' The exact type comparison rejects subclasses of GeometryNode as well as
						' other types, and only nodes whose data type is REGION produce a layer
						' from this list.
						If regionEntity IsNot Nothing AndAlso regionEntity.GetType Is GetType(GeometryNode) Then
							Dim regionGeomNode = CType(regionEntity, GeometryNode)
							If regionGeomNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.REGION Then
								AddRegionToExporter(regionGeomNode.Name, regionGeomNode.PointsCurrent)
							End If
						End If
					Next
				End If

				'now surface
				Dim surfEntities = feSrc.SurfaceEntities
				If surfEntities IsNot Nothing Then
					For Each surfEntity In surfEntities
						If surfEntity IsNot Nothing AndAlso surfEntity.GetType Is GetType(GeometryNode) Then
							Dim surfGeomNode = CType(surfEntity, GeometryNode)
							' GRID nodes give a grid layer from the X, Y and Z lists, MESH nodes
							' give an indexed or plain point mesh, and POLYGON nodes give a
							' one-polyline layer; any other data type is skipped.
							If surfGeomNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.GRID Then
								AddGridToExporter(surfGeomNode.Name, surfGeomNode.GridXCurrent, surfGeomNode.GridYCurrent, surfGeomNode.GridZCurrent)
							ElseIf surfGeomNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
								If surfGeomNode.IsIndexedMesh Then
									AddMeshToExporter(surfGeomNode.Name, surfGeomNode.PointsCurrent, surfGeomNode.MeshCurrent)
								Else
									AddMeshToExporter(surfGeomNode.Name, surfGeomNode.PointsCurrent)
								End If
							ElseIf surfGeomNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.POLYGON Then
								AddPolylineToExporter(surfGeomNode.Name, surfGeomNode.PointsCurrent)
							End If
						End If
					Next
				End If

				'now slope less
				Dim slopeSmoothEntities = feSrc.SlopeSurfaceEntities
				If slopeSmoothEntities IsNot Nothing Then
					For Each slopeEntity In slopeSmoothEntities
						' Slope entities use the same exact-type check and data-type dispatch as
						' the surface list.
						If slopeEntity IsNot Nothing AndAlso slopeEntity.GetType Is GetType(GeometryNode) Then
							Dim slopeGeomNode = CType(slopeEntity, GeometryNode)
							If slopeGeomNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.GRID Then
								AddGridToExporter(slopeGeomNode.Name, slopeGeomNode.GridXCurrent, slopeGeomNode.GridYCurrent, slopeGeomNode.GridZCurrent)
							ElseIf slopeGeomNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
								If slopeGeomNode.IsIndexedMesh Then
									AddMeshToExporter(slopeGeomNode.Name, slopeGeomNode.PointsCurrent, slopeGeomNode.MeshCurrent)
								Else
									AddMeshToExporter(slopeGeomNode.Name, slopeGeomNode.PointsCurrent)
								End If
							ElseIf slopeGeomNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.POLYGON Then
								AddPolylineToExporter(slopeGeomNode.Name, slopeGeomNode.PointsCurrent)
							End If
						End If
					Next
				End If

				'water table
				Dim wtEntities = feSrc.WaterTableEntities
				If wtEntities IsNot Nothing Then
					For Each waterTableEntity In wtEntities
						' Water-table entities follow the same dispatch, each valid node producing
						' one layer.
						If waterTableEntity IsNot Nothing AndAlso waterTableEntity.GetType Is GetType(GeometryNode) Then
							Dim waterTableNode = CType(waterTableEntity, GeometryNode)
							If waterTableNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.GRID Then
								AddGridToExporter(waterTableNode.Name, waterTableNode.GridXCurrent, waterTableNode.GridYCurrent, waterTableNode.GridZCurrent)
							ElseIf waterTableNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
								If waterTableNode.IsIndexedMesh Then
									AddMeshToExporter(waterTableNode.Name, waterTableNode.PointsCurrent, waterTableNode.MeshCurrent)
								Else
									AddMeshToExporter(waterTableNode.Name, waterTableNode.PointsCurrent)
								End If
							ElseIf waterTableNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.POLYGON Then
								AddPolylineToExporter(waterTableNode.Name, waterTableNode.PointsCurrent)
							End If
						End If
					Next
				End If

				'now internal boundary lines
				Dim internalBLinesList = feSrc.GetSpecificFeatureList(GeneralDEF.FEATURE_TYPE.InternalBoundaryLine)
				If internalBLinesList.Count > 0 Then
					' Each feature becomes a separate layer, and all of them share the name
					' "Internal Boundary lines", so the file can hold many layers with one name.
					For Each boundaryFeature In internalBLinesList
						If boundaryFeature IsNot Nothing Then
							Dim oneBoundaryLine = CType(boundaryFeature, OneFeature)
							Dim polyline = New Polygon3d
							For Each vertex In oneBoundaryLine.Polyline.pVertex
								If vertex IsNot Nothing Then
									' Z is forced to 0, which flattens the line onto the XY plane.
									' Null vertices are dropped, so a polyline can end up with
									' fewer points or with none.
									polyline.Add(New Vector3d(vertex.X, vertex.Y, 0))
								End If
							Next
							AddPolylineToExporter("Internal Boundary lines", polyline)
						End If
					Next
				End If

				'Mesh lines
				Dim meshLinesList = feSrc.GetSpecificFeatureList(GeneralDEF.FEATURE_TYPE.MeshLine)
				If meshLinesList.Count > 0 Then
					For Each meshFeature In meshLinesList
						If meshFeature IsNot Nothing Then
							Dim oneMeshLine = CType(meshFeature, OneFeature)
							Dim polyline = New Polygon3d
							For Each vertex In oneMeshLine.Polyline.pVertex
								If vertex IsNot Nothing Then
									polyline.Add(New Vector3d(vertex.X, vertex.Y, 0))
								End If
							Next
							' Mesh lines are flattened the same way, one layer per feature, all
							' named "Mesh lines".
							AddPolylineToExporter("Mesh lines", polyline)
						End If
					Next
				End If

				'crease lines
				Dim creaseLinesList = feSrc.GetSpecificFeatureList(GeneralDEF.FEATURE_TYPE.CreaseLine)
				If creaseLinesList.Count > 0 Then
					For Each creaseLine In creaseLinesList
						If creaseLine IsNot Nothing Then
							Dim onecreaseLine = CType(creaseLine, OneFeature)
							Dim polyline = New Polygon3d
							For Each vertex In onecreaseLine.Polyline.pVertex
								If vertex IsNot Nothing Then
									polyline.Add(New Vector3d(vertex.X, vertex.Y, 0))
								End If
							Next
							' Crease lines follow the same pattern under the shared name "Crease
							' lines".
							AddPolylineToExporter("Crease lines", polyline)
						End If
					Next
				End If

			End If
		End Sub
		''' <summary>
		''' Writes every layer added since construction, and nothing for non-DXF types. A second
		''' call writes the same layers again.
		''' </summary>
		Public Sub Export(fileName As String)
			Select Case _fileType
				Case GeometryNode.GEOMETRY_FILE_TYPE.DXF
					If _dxfExporter IsNot Nothing Then
						_dxfExporter.Write(fileName)
					End If
			End Select
		End Sub
#End Region

#Region "Private methods"
		Private Sub AddRegionToExporter(layerName As String, region As Polygon3d)
			Select Case _fileType
				Case GeometryNode.GEOMETRY_FILE_TYPE.DXF
					If _dxfExporter IsNot Nothing Then
						Dim newLayer = New ExportDXFFile.Layer
						' Only spaces are replaced, so "Crease lines" becomes "Crease_lines" and
						' other characters pass through unchanged.
						newLayer.Name = layerName.Replace(" ", "_")
						newLayer.Region = region
						_dxfExporter.Layers.Add(newLayer)
					End If
			End Select
		End Sub
		Private Sub AddGridToExporter(layerName As String, gridX As List(Of Double), gridY As List(Of Double), gridZ As List(Of Double))
			Select Case _fileType
				Case GeometryNode.GEOMETRY_FILE_TYPE.DXF
					If _dxfExporter IsNot Nothing Then
						Dim newLayer = New ExportDXFFile.Layer
						newLayer.Name = layerName.Replace(" ", "_")
						' The layer keeps references to the lists it is given, not copies.
						newLayer.GridX = gridX
						newLayer.GridY = gridY
						newLayer.GridZ = gridZ
						_dxfExporter.Layers.Add(newLayer)
					End If
			End Select
		End Sub
		Private Sub AddMeshToExporter(layerName As String, points As Polygon3D)
			Select Case _fileType
				Case GeometryNode.GEOMETRY_FILE_TYPE.DXF
					If _dxfExporter IsNot Nothing Then
						Dim newLayer = New ExportDXFFile.Layer
						newLayer.Name = layerName.Replace(" ", "_")
						newLayer.MeshPoints = points
						' False marks the layer to use the points alone, and MeshIndexes stays
						' unset.
						newLayer.IsMeshIndexed = False
						_dxfExporter.Layers.Add(newLayer)
					End If
			End Select
		End Sub
		Private Sub AddMeshToExporter(layerName As String, points As Polygon3D, indexes As List(Of Integer))
			Select Case _fileType
				Case GeometryNode.GEOMETRY_FILE_TYPE.DXF
					If _dxfExporter IsNot Nothing Then
						Dim newLayer = New ExportDXFFile.Layer
						newLayer.Name = layerName.Replace(" ", "_")
						newLayer.MeshPoints = points
						newLayer.MeshIndexes = indexes
						' True marks the layer to pair the points with the index list taken from
						' the node's MeshCurrent.
						newLayer.IsMeshIndexed = True
						_dxfExporter.Layers.Add(newLayer)
					End If
			End Select
		End Sub
		Private Sub AddPolylineToExporter(layerName As String, polyline As Polygon3D)
			Select Case _fileType
				Case GeometryNode.GEOMETRY_FILE_TYPE.DXF
					If _dxfExporter IsNot Nothing Then
						Dim newLayer = New ExportDXFFile.Layer
						newLayer.Name = layerName.Replace(" ", "_")
						' The single polyline is wrapped in a one-element list, so each call
						' yields a layer with exactly one polyline.
						newLayer.Polylines = New List(Of Polygon3D)({polyline})
						_dxfExporter.Layers.Add(newLayer)
					End If
			End Select
		End Sub
#End Region
	End Class
End Namespace
