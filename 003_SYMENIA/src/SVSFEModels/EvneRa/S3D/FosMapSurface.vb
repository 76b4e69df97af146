Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIADataSource
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.EvneRa.BackEnd

Namespace SVSFEModels.EvneRa.S3D
	<Serializable>
	Public Class FosMapSurface
		Inherits GeometryNode

		Public Width As Integer = 2048
		Public Height As Integer = 2048
		Public ScaleFactor As Integer = 1
		Const CacheSizeFactor As Integer = 16


		''' <summary>
		''' The map is stored in XML as a single string and parsed back into FosMapValues.
		''' </summary>
		<Xml.Serialization.XmlElement("FosMapValues")>
		Public Property XMLFosMapValues As String
			Get
				Return Utilities.Conversion.Array1DToString(FosMapValues)
			End Get
			Set(value As String)
				FosMapValues = Utilities.Conversion.StringToList1D_Single(value).ToArray
			End Set
		End Property

		<Xml.Serialization.XmlIgnore>
		Public FosMapValues() As Single

		Public Sub New()
			' For XML serialization
		End Sub

		Public Sub New(key As Integer, geometryReference As GeometryNode, clippedRegions As IEnumerable(Of ModelVolumeClippedRegion))
			Dim meshGn = geometryReference.ToMeshGn(key)

			Me.MemberCopy(meshGn)
			' Names repeat every ten keys.
			Me.Name = "FosMapSurface" & (key Mod 10)
			Me.DisableGfx = False
			Me.ShowLines = False
			Me.ShowFill = True
			Me.FillColor = Color.White
			Me.UsePaletteColor = False

			If ContourSettings Is Nothing Then
				ContourSettings = New GeometryNodeContourSettings()
			End If
			ContourSettings.ShowContours = False
			ContourSettings.ContourTemplateKey = 396
			ContourSettings.IncludeOutOfRangeData = True
			ContourSettings.IsFOSContour = True

			' Show for all 3D views
			Me.PerSceneVisibility = New Dictionary(Of SYMENIADataSource.DisplayView, Boolean) From
				{{SYMENIADataSource.DisplayView.XYZView, True},
				{SYMENIADataSource.DisplayView.PlanView, True}
				}


			' Contour surface geometry is only calculated for non-negative reference keys.
			If geometryReference.Key >= 0 Then
				CalcContourSurfaceGeometry(clippedRegions)
			End If

			Me.RebuildGeometryCache()

			' ReDim takes an upper bound, so the array holds Width * Height + 1 values.
			ReDim FosMapValues(Width * Height)

		End Sub

		''' <summary>
		''' Keeps only the triangles of the copied reference mesh whose centroid lies in one of the
		''' clipped regions, so the map covers the model area alone.
		''' </summary>
		Private Sub CalcContourSurfaceGeometry(clippedRegions As IEnumerable(Of ModelVolumeClippedRegion))
			If Points Is Nothing OrElse Mesh Is Nothing OrElse clippedRegions Is Nothing Then Return
			Dim kept As New List(Of Integer)
			For i = 0 To Mesh.Count - 3 Step 3
				Dim c = (Points(Mesh(i)) + Points(Mesh(i + 1)) + Points(Mesh(i + 2))) / 3.0
				If clippedRegions.Any(Function(r) r.ContainsNotInHole(c.X, c.Y)) Then kept.AddRange({Mesh(i), Mesh(i + 1), Mesh(i + 2)})
			Next
			Mesh = kept
		End Sub

		Public Sub CalculateContourValues(slipSurfaces As IEnumerable(Of Slope_DEF.OneSlipSurface_3D), elevationReference As GeometryNode, dataSrc As SYMENIAFrontEndModelSource)
			' Sorting by factor of safety is what makes the first accepted slip in a cell the
			' lowest one, so the Exit For below is correct. The spatial cache stores indices into
			' this sorted array.
			Dim slipSurfOrder = slipSurfaces.OrderBy(Function(s) s.FactorOfSafety).ToArray

			Dim sinRad(slipSurfOrder.Count - 1) As Single
			Dim cosRad(slipSurfOrder.Count - 1) As Single

			' We need sin,cos of the rotation angle of each slip surface essentially on-demand. However these functions are actually quite slow
			' and have too much overhead to run within the parallel loop thread, so we'll precompute them here into an array.
			For i As Integer = 0 To slipSurfOrder.Count - 1
				Dim rotationAngle = slipSurfOrder(i).RotationAngle
				' For NaN angles, sin and cos stay 0. They are never read, because rotation is
				' skipped for NaN.
				If Not Single.IsNaN(rotationAngle) Then
					Dim radAngle = rotationAngle * Math.PI / 180
					sinRad(i) = CSng(Math.Sin(radAngle))
					cosRad(i) = CSng(Math.Cos(radAngle))
				End If
			Next

			Dim spatialCache = CalculateSpatialCache(slipSurfOrder, elevationReference, sinRad, cosRad, dataSrc)

			Dim size = Me.BoundingBox.Delta
			Dim cellSize = size
			' Dividing by Width - 1 puts column 0 and column Width - 1 exactly on the box edges.
			' For example, 2048 columns span 2047 intervals.
			cellSize.X /= (Me.Width - 1)
			cellSize.Y /= (Me.Height - 1)

			' This is half the XY diagonal of the bounding box. For example, a 100 x 60 box gives
			' about 58.3.
			Dim maxRadius = (size / 2).ToVector2d.Length

			' This is executed in Parallel so that it runs considerably faster on CPUs with >1 cores
			Parallel.For(0, Me.Height, Sub(row As Integer)
				Dim checkPt3d As New Vector2d
				Dim rotVec As New Vector2d

				For col As Integer = 0 To Me.Width - 1
					' Calculate the cell index for the point in the array
					Dim cellIndex As Integer = row * Me.Width + col

					' Start assuming there is no solution
					FosMapValues(cellIndex) = 0

					' Each cache cell covers 16x16 map cells. For example, with Height 2048, row
					' 37 and col 100 give 2 * 128 + 6 = 262.
					Dim cacheIndex = row \ CacheSizeFactor * (Me.Height \ CacheSizeFactor) + col \ CacheSizeFactor
					' The cache holds ascending indices, taken from SortedSet, so this loop still
					' visits slips from lowest to highest factor of safety.
					Dim indicesInCol = spatialCache(cacheIndex)
					If indicesInCol.Count = 0 Then
						Continue For
					End If

					' Create a pt3d at our current location
					Dim pt3d = Me.BoundingBox.MinimumPoint
					pt3d.X += col * cellSize.X
					pt3d.Y += row * cellSize.Y
					pt3d.Z = elevationReference.GetInterpolatedElevation(pt3d.X, pt3d.Y)
					' Cells outside the elevation reference keep the value 0.
					If Double.IsNaN(pt3d.Z) Then Continue For

					checkPt3d.SetValues(pt3d.X, pt3d.Y)

					rotVec.SetValues(checkPt3d)

					Dim lastCenterPt As Vector2d = Nothing
					' NaN never compares equal, so the first slip with an origin always takes the
					' rotation branch. The first test short-circuits before lastCenterPt is read.
					' Slips whose angle is NaN also recompute every time.
					Dim lastRotAng = Single.NaN

					' Loop thru the FOS values
					For Each index In indicesInCol
						' Get the slip surface from the index
						Dim slip = slipSurfOrder(index)

						' Rotation angle calculations
						If slip.RotationOrigin IsNot Nothing Then
							' Make sure to reset the rotation point between each one (can modify in the rotation functions)
							' Looping thru in order we can assume that if we encounter a NaN the rotation origin was not updated
							If slip.RotationAngle <> lastRotAng OrElse
							   slip.RotationOrigin.X <> lastCenterPt.X OrElse
							   slip.RotationOrigin.Y <> lastCenterPt.Y Then

								' Track when the rotation data changes so we don't need to update the values unless we need to
								lastRotAng = slip.RotationAngle
								lastCenterPt = slip.RotationOrigin

								' Reset rotVec
								rotVec.SetValues(checkPt3d)

								' Only rotate if it is supported by the calculation engine
								If Not Single.IsNaN(slip.RotationAngle) AndAlso slip.RotationAngle <> 0 Then

									' This rotates the point about RotationOrigin by minus the
									' angle. For example, at 90° an offset of (1, 0) becomes (0,
									' -1).
									Dim tmpX = checkPt3d.X - slip.RotationOrigin.X
									Dim tmpY = checkPt3d.Y - slip.RotationOrigin.Y

									Dim cos = cosRad(index)
									Dim sin = sinRad(index)

									' Inline the code that is called thousands of times a second as
									' that allows the backend compiler to optimize further
									Dim tmpR = tmpX * cos
									Dim tmpX2 = tmpY * cos

									tmpR = tmpR + tmpY * sin
									tmpX2 = tmpX2 - tmpX * sin

									rotVec.X = tmpR + slip.RotationOrigin.X
									rotVec.Y = tmpX2 + slip.RotationOrigin.Y

								End If
							End If
						End If

						' Check if the point lies within a slip surface. Return FOS of 0 if it does not
						' Also make sure the point is in the columns around the centers of the slip surface(clips into slip if radii are switched)
						Dim distAboveSlip As Double
						If Geometry.PointInsideSlipSurface(checkPt3d, rotVec, slip, dataSrc, distAboveSlip) AndAlso
						   distAboveSlip <= pt3d.Z + 0.001 AndAlso
						   IsPointInColumnRange(rotVec, slip, maxRadius) Then

							' Check if the point is above the bedrock layer
							Dim intBedElev = dataSrc.CompositeBedrockSurface.GetInterpolatedElevation(checkPt3d)
							' A NaN bedrock elevation means there is no bedrock under this point,
							' so the slip is accepted.
							If intBedElev.IsNaN OrElse intBedElev + 0.00000001 < pt3d.Z Then
								Me.FosMapValues(cellIndex) = slip.FactorOfSafety
								Exit For

							End If
						End If
					Next
				Next
			End Sub)

			' Smoothing runs only after every cell has been filled.
			If Me.ScaleFactor > 1 Then
				Me.Scale()
			End If
		End Sub

		Public Sub UpdateTexture(fosContourSettings As FoSContourSettings, contourTemplate As View.ContourTemplate)
			ContourSettings.SynchronizeFromTemplate(contourTemplate)

			' The colour map is only flagged for recalculation when a threshold actually changes.
			' The contour levels are reapplied every time.
			If ContourSettings.threshold1 <> fosContourSettings.threshold1 OrElse
			ContourSettings.threshold2 <> fosContourSettings.threshold2 OrElse
			ContourSettings.threshold3 <> fosContourSettings.threshold3 Then
				ContourSettings.threshold1 = fosContourSettings.threshold1
				ContourSettings.threshold2 = fosContourSettings.threshold2
				ContourSettings.threshold3 = fosContourSettings.threshold3

				Dim cmap = ContourSettings.GetColorMap()
				cmap.threshold1 = ContourSettings.threshold1
				cmap.threshold2 = ContourSettings.threshold2
				cmap.threshold3 = ContourSettings.threshold3
				' Assigning the scheme to itself runs its setter, which resets the recalculation
				' flags.
				cmap.ColorScheme = cmap.ColorScheme 'Updates contour recalculation flags

				ContourSettings.NeedToRecalculate = True
			End If

			ContourSettings.SetRangeAndContourLevels(GeometryNodeContourSettings.LEVEL_RANGE.CUSTOM, fosContourSettings.GetContourLevelsAsList)

		End Sub

		Public Sub SaveAsPngFile(path As String)
			Using bm As New Drawing.Bitmap(Me.Width, Me.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)
				Dim data = bm.LockBits(New Rectangle(0, 0, Me.Width, Me.Height), Imaging.ImageLockMode.WriteOnly, bm.PixelFormat)

				' Each Single's four raw bytes fill one 32bpp pixel. Width * Height values
				' therefore exactly fill the bitmap.
				Marshal.Copy(Me.FosMapValues, 0, data.Scan0, Me.Width * Me.Height)

				bm.UnlockBits(data)

				' Map row 0 is the minimum Y of the box, but bitmap row 0 is the top. The flip
				' puts north up.
				bm.RotateFlip(RotateFlipType.RotateNoneFlipY)
				bm.Save(path, ImageFormat.Png)
			End Using
		End Sub

		Public Function SaveColoredAsPngFile(path As String, Optional missingDataAsTransparent As Boolean = True, Optional scaleAspectRatio As Double = 1) As (Width As Integer, Height As Integer)
			' Values below 0.1, including the 0 used for no solution, are left out. minVal is
			' therefore never 0, and it falls back to 1.0 when no cell has a solution.
			Dim filteredFosMapValues = FosMapValues.
				Where(Function(v) CDbl(v) >= 0.1).
				ToArray
			Dim minVal As Single
			If filteredFosMapValues.Length > 0 Then
				minVal = filteredFosMapValues.Min
			Else
				minVal = 1.0F
			End If

			Dim minvalColor = Color.Purple

			Using bm As New Drawing.Bitmap(Me.Width, Me.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)
				Dim data = bm.LockBits(New Rectangle(0, 0, Me.Width, Me.Height), Imaging.ImageLockMode.WriteOnly, bm.PixelFormat)

				Dim rgb(Me.Width * Me.Height * 4 - 1) As Byte
				Dim contourMap = Me.ContourSettings.GetColorMap()
				For row As Integer = 0 To Me.Height - 1
					For col As Integer = 0 To Me.Width - 1
						Dim idx As Integer = row * Me.Width + col
						Dim fosMapVal = FosMapValues(idx)
						Dim pixelColor = contourMap.ContourColor(fosMapVal)
						If fosMapVal = minVal Then
							pixelColor(0) = minvalColor.R
							pixelColor(1) = minvalColor.G
							pixelColor(2) = minvalColor.B
						ElseIf fosMapVal = 0 Then
							pixelColor(0) = 160
							pixelColor(1) = 160
							pixelColor(2) = 160
						End If
						' GDI+ 32bpp ARGB memory holds bytes in the order B, G, R, A. Reversing
						' lets the R, G, B entries land in that order.
						Array.Reverse(pixelColor)

						' Alpha is set separately so that cells with no solution can be fully
						' transparent.
						rgb(idx * 4 + 3) = If(fosMapVal = 0 AndAlso missingDataAsTransparent, 0, 255)

						For i As Integer = 0 To 2
							rgb(idx * 4 + i) = pixelColor(i)
						Next
					Next
				Next
				Marshal.Copy(rgb, 0, data.Scan0, rgb.Length)

				bm.UnlockBits(data)

				bm.RotateFlip(RotateFlipType.RotateNoneFlipY)

				Dim bitMapUsed As Image = bm
				If scaleAspectRatio <> 1 Then
					bitMapUsed = Utilities.ResizeImage.Resize(bm, scaleAspectRatio)
				End If

				bitMapUsed.Save(path, ImageFormat.Png)

				Dim imageWidth = bitMapUsed.Width
				Dim imageHeight = bitMapUsed.Height

				' Only the resized copy is disposed here. The original bitmap is released by the
				' Using block.
				If scaleAspectRatio <> 1 Then
					bitMapUsed.Dispose()
				End If

				Return (imageWidth, imageHeight)
			End Using
		End Function

		Private Function CalculateSpatialCache(slips As Slope_DEF.OneSlipSurface_3D(), elevationReference As GeometryNode, sinRad() As Single, cosRad() As Single, dataSrc As SYMENIAFrontEndModelSource) As Integer()()
			Dim scColumns = Me.Width \ CacheSizeFactor
			Dim numColumns = scColumns + 1
			Dim scRows = Me.Height \ CacheSizeFactor
			Dim numRows = scRows + 1

			Dim size = Me.BoundingBox.Delta
			Dim cellSize = size
			' Corner points sit at multiples of this size. numColumns = scColumns + 1 points reach
			' the far edge of the box.
			cellSize.X = cellSize.X / scColumns
			cellSize.Y = cellSize.Y / scRows

			Dim maxRadius = size.ToVector2d.Length


			Dim indicesInColumns(numColumns * numRows - 1) As SortedSet(Of Integer)

			' Loop thru all of the columns and check which surfaces intersect them
			Parallel.For(0, numRows, Sub(row)
				Dim checkPt3d As New Vector2d
				Dim rotVec As New Vector2d

				For col As Integer = 0 To numColumns - 1
					' Calculate the cell index for the point in the array
					Dim cellIndex As Integer = row * numRows + col

					' Every cell gets its own set, so the parallel rows never share a SortedSet.
					indicesInColumns(cellIndex) = New SortedSet(Of Integer)

					' Create a pt3d at our current location
					Dim pt3d = Me.BoundingBox.MinimumPoint
					pt3d.X += col * cellSize.X
					pt3d.Y += row * cellSize.Y
					pt3d.Z = elevationReference.GetInterpolatedElevation(pt3d.X, pt3d.Y)
					If Double.IsNaN(pt3d.Z) Then Continue For

					checkPt3d.SetValues(pt3d.X, pt3d.Y)

					rotVec.SetValues(checkPt3d)

					Dim lastCenterPt As Vector2d = Nothing
					Dim lastRotAng = Single.NaN

					For iSlipIdx = 0 To slips.Count - 1
						' Flag if a slip intersects the column nearby a subcube
						Dim index = iSlipIdx
						Dim slip = slips(index)

						' Rotation angle calculations
						If slip.RotationOrigin IsNot Nothing Then
							' Make sure to reset the rotation point between each one (can modify in the rotation functions)
							' Looping thru in order we can assume that if we encounter a NaN the rotation origin was not updated
							If slip.RotationAngle <> lastRotAng OrElse
							   slip.RotationOrigin.X <> lastCenterPt.X OrElse
							   slip.RotationOrigin.Y <> lastCenterPt.Y Then

								' Track when the rotation data changes so we don't need to update the values unless we need to
								lastRotAng = slip.RotationAngle
								lastCenterPt = slip.RotationOrigin

								' Reset rotVec
								rotVec.SetValues(checkPt3d)

								' Only rotate if it is supported by the calculation engine
								If Not Single.IsNaN(slip.RotationAngle) AndAlso slip.RotationAngle <> 0 Then

									Dim tmpX = checkPt3d.X - slip.RotationOrigin.X
									Dim tmpY = checkPt3d.Y - slip.RotationOrigin.Y

									Dim cos = cosRad(index)
									Dim sin = sinRad(index)

									' Inline the code that is called thousands of times a second as
									' that allows the backend compiler to optimize further
									Dim tmpR = tmpX * cos
									Dim tmpX2 = tmpY * cos

									tmpR = tmpR + tmpY * sin
									tmpX2 = tmpX2 - tmpX * sin

									rotVec.X = tmpR + slip.RotationOrigin.X
									rotVec.Y = tmpX2 + slip.RotationOrigin.Y

								End If
							End If
						End If

						' Check if the point lies within a slip surface
						' Also make sure the point is in the columns around the centers of the slip surface(clips into slip if radii are switched)
						Dim distAboveSlip As Double
						If Geometry.PointInsideSlipSurface(checkPt3d, rotVec, slip, dataSrc, distAboveSlip) AndAlso
						   distAboveSlip <= pt3d.Z + 0.1 AndAlso
						   IsPointInColumnRange(rotVec, slip, maxRadius) Then

							' Check if the point is above the bedrock layer
							Dim intBedElev = dataSrc.CompositeBedrockSurface.GetInterpolatedElevation(checkPt3d)
							If intBedElev.IsNaN OrElse intBedElev + 0.00000001 < pt3d.Z Then
								indicesInColumns(cellIndex).Add(index)
							End If
						End If
					Next
				Next
			End Sub)



			' Create the new 1/16px spatial cache
			' SC = subcube; scx, scy are indices of this spatial cache array
			Dim scSize = scColumns * scRows

			Dim spatialCache(scSize - 1) As SortedSet(Of Integer)
			Dim resSpatialCache(scSize - 1)() As Integer

			' For each subcube, combine the values from the 4 smaller cubes that make it up
			For scx As Integer = 0 To scColumns - 1
				For scy As Integer = 0 To scRows - 1
					Dim scIdx = scx * scRows + scy

					spatialCache(scIdx) = New SortedSet(Of Integer)

					' Add the 4 indices together.
					For i As Integer = 0 To 1
						For j As Integer = 0 To 1
							' Each cache cell combines the slip sets sampled at its four corner
							' points. This is why the corner grid has one more row and column than
							' there are cache cells.
							spatialCache(scIdx).UnionWith(indicesInColumns((scx + i) * numRows + (scy + j)))
						Next
					Next

					resSpatialCache(scIdx) = spatialCache(scIdx).ToArray()
				Next
			Next

			Return resSpatialCache
		End Function

		''' <summary>
		''' Adding the margin to both radii widens the accepted box around the slip's top center on
		''' each axis.
		''' </summary>
		Private Function IsPointInColumnRange(p As Vector2d, slip As Slope_DEF.OneSlipSurface_3D, halfCell As Double) As Boolean
			Dim xDist = slip.topCenterPoint.X - p.X
			Dim yDist = slip.topCenterPoint.Y - p.Y

			' To avoid tapering issues in the check, add the slip surface radius to the check
			Return Math.Abs(xDist) <= slip.topRadius + halfCell AndAlso Math.Abs(yDist) <= slip.topRadiusY + halfCell

		End Function

		Private Sub Scale()

			' Create the higher res array
			Dim scaledWidth = Me.Width * Me.ScaleFactor
			Dim scaledHeight = Me.Height * Me.ScaleFactor

			Dim bbSize = BoundingBox.Delta
			bbSize.X /= (scaledWidth - 1)
			bbSize.Y /= (scaledHeight - 1)

			Dim scaledFosMapValues(scaledHeight * scaledWidth) As Single

			Parallel.For(0, scaledHeight, Sub(row As Integer)

				Dim tmpVals(24) As Single
				Dim tmpFos(4) As Single

				' Simple bilinear filter
				For col As Integer = 0 To scaledWidth - 1

					' For example, with ScaleFactor 2, col 5 maps to source column 2.5.
					Dim dX As Single = col / ScaleFactor
					Dim dY As Single = row / ScaleFactor

					Dim furthestRow As Integer = CInt(Math.Truncate(dY))
					' Adding 0.001 keeps the second sample one cell past the first even on exact
					' grid points. For example, dY = 3 gives rows 3 and 4.
					Dim closestRow As Integer = CInt(Math.Ceiling(dY + 0.001))
					Dim furthestCol As Integer = CInt(Math.Truncate(dX))
					Dim closestCol As Integer = CInt(Math.Ceiling(dX + 0.001))

					For i As Integer = 0 To 4
						For j As Integer = 0 To 4

							Dim tmpIdx As Integer = i * 5 + j

							Dim closestColActual As Integer = Math.Max(Math.Min(furthestCol + j, Me.Width - 1), 0)
							Dim furthestColActual As Integer = Math.Max(Math.Min(closestCol + j, Me.Width - 1), 0)
							Dim closestRowActual As Integer = Math.Max(Math.Min(furthestRow + i, Me.Height - 1), 0)
							Dim furthestRowActual As Integer = Math.Max(Math.Min(closestRow + i, Me.Height - 1), 0)

							tmpFos(0) = Me.FosMapValues(closestRowActual * Me.Width + closestColActual)
							tmpFos(1) = Me.FosMapValues(closestRowActual * Me.Width + furthestColActual)
							tmpFos(2) = Me.FosMapValues(furthestRowActual * Me.Width + closestColActual)
							tmpFos(3) = Me.FosMapValues(furthestRowActual * Me.Width + furthestColActual)

							' Use the average as the value if any of the values were 0, since this would be denoted as NaN and should lower the value
							Dim count As Integer = 0
							Dim total As Single = 0
							For ind = 0 To 3
								If tmpFos(ind) > 0 Then
									count += 1
									total += tmpFos(ind)
								End If
							Next

							' Zero means no solution. Fewer than two valid neighbours also gives
							' no solution, and two or three valid neighbours give their plain
							' average.
							If count < 2 Then
								tmpVals(tmpIdx) = 0
							ElseIf count < 4 Then
								tmpVals(tmpIdx) = total / count
							Else

								' Bilinear interpolation
								Dim x1 = dX + j
								Dim y1 = dY + i

								' Get weighted x average.
								Dim fosWeightedFirstRowX = (furthestColActual - x1) * tmpFos(0) + (x1 - closestColActual) * tmpFos(1)
								Dim fosWeightedSecondRowX = (furthestColActual - x1) * tmpFos(2) + (x1 - closestColActual) * tmpFos(3)

								' Get the weighted y average, average with the x averages
								Dim fosWeightedY = (furthestRowActual - y1) * fosWeightedFirstRowX + (y1 - closestRowActual) * fosWeightedSecondRowX

								tmpVals(tmpIdx) = fosWeightedY

							End If

						Next
					Next

					' Now use a median filter of the 5x5
					Array.Sort(tmpVals)

					' Sorting 25 values puts the median at index 12. The Min of entries 12 and 13
					' always returns entry 12.
					scaledFosMapValues(row * scaledWidth + col) = Math.Min(tmpVals(tmpVals.Count \ 2), tmpVals(tmpVals.Count \ 2 + 1))
				Next
			End Sub)

			' After this, Width and Height describe the scaled array. Any later use of the map,
			' such as saving, uses the scaled size.
			Me.Width = scaledWidth
			Me.Height = scaledHeight

			Me.FosMapValues = scaledFosMapValues

		End Sub

	End Class
End Namespace
