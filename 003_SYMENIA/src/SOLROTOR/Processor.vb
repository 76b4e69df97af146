' Gathers the slope results of many child analyses of a parent model, merges them into one output
' model, and saves their trial slips. The constructor sizes one critical-mass slot per selected
' method. RestoreCompressedSolutions can first unpack zipped child solutions. Each child result
' file then goes through AfterOne, which adds a SolrotorResult, its trial slips and any lower-FoS
' critical masses to fields shared across calls; SyncLock guards these so calls can overlap.
' CollectResults and WriteSolution then read that accumulated state, so they should run only after
' every AfterOne call has finished.
Imports System.IO
Imports System.Threading
Imports NLog
Imports SYMENIA.Model
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SVSBEMesh
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.S2D.Model
Imports SYMENIA.SVSFEModels.EvneRa.S3D.Model
Imports SYMENIA.EvneRa
Imports SYMENIA.EvneRa.BackEnd
Imports System.IO.Compression

Namespace SOLROTOR
	''' <summary>
	''' One instance serves a single parent model and its .SVA path, and keeps 2D or 3D mode fixed
	''' for every child it processes.
	''' </summary>
	Public Class Processor

		Private svaPath As String
		Private parentModel As LanroRenModel = Nothing
		Private outModel As LanroRenModel = Nothing
		Private settings As BatchAnalysisSettings = Nothing
		Private is3d As Boolean
		''' <summary>
		''' Holds one entity for each child that reaches the end of AfterOne, including children
		''' whose status is NoValidSlips.
		''' </summary>
		Private resultEnts As New List(Of SolrotorResult)
		''' <summary>
		''' Keyed by the global index ID given to each child's entity, so every slip list can be
		''' matched to its SolrotorResult.
		''' </summary>
		Private trials2d As New Dictionary(Of Integer, List(Of SVSFEModels.EvneRa.Common.Slope_DEF.OneSlipSurface))
		Private trials3d As New Dictionary(Of Integer, List(Of SVSFEModels.EvneRa.Common.Slope_DEF.OneSlipSurface_3D))
		''' <summary>
		''' Slot i holds the sliding mass with the lowest FoS for selected method i across all
		''' children seen so far.
		''' </summary>
		Private criticalMasses() As SlidingMass2D
		Private criticalMasses3d() As SlidingMass3D

		Private Shared log As Logger = LogManager.GetCurrentClassLogger()

		Public Sub New(svaPath As String, model As LanroRenModel, is3d As Boolean)
			Me.svaPath = svaPath
			Me.parentModel = model
			settings = model.svFEModelDataSource.GlobalModelSettings.SolrotorSettings.AnalysisSettings
			Me.is3d = is3d
			' Array length equals the count of selected methods; for example, 3 methods give slots
			' 0 to 2, indexed the same way as validMethodIndex.
			criticalMasses = New SlidingMass2D(parentModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.TotalSelectedMethods() - 1) {}
			criticalMasses3d = New SlidingMass3D(parentModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.TotalSelectedMethods() - 1) {}
		End Sub

		Public Sub RestoreCompressedSolutions(parentSvmPath As String)
			Dim junitSolutionsDir As DirectoryInfo = SliceExporter.GetChildrenDir(parentSvmPath)
			If Not Directory.Exists(junitSolutionsDir.FullName) Then
				Exit Sub
			End If

			' Only zips whose name contains a hyphen are treated as child results; the child name
			' is the zip name without its extension.
			For Each childResultZip As FileInfo In junitSolutionsDir.EnumerateFiles("*-*.zip")
				Dim childName As String = Path.GetFileNameWithoutExtension(childResultZip.Name)

				' don't overwrite existing files here when the original SVA exists - respect the decompressed file and trust that the SvaCompressor did its job
				Dim decompressedPath As String = $"{junitSolutionsDir}\{childName}\{childName}.sva"
				' A child whose .sva already exists is skipped entirely, so none of its zip
				' entries are extracted.
				If Not File.Exists(decompressedPath) Then
					Dim destinationDirectory As String = $"{junitSolutionsDir}\{childName}"
					Directory.CreateDirectory(destinationDirectory)

					SliceExporter.DeleteChildSolutionFiles(destinationDirectory, childName, False)

					Dim zipLastWriteTime As Date = File.GetLastWriteTime(childResultZip.FullName)
					Using zip As ZipArchive = ZipFile.OpenRead(childResultZip.FullName)
						For Each entry As ZipArchiveEntry In zip.Entries
							' Only the entry name is used, so any folder structure inside the
							' archive is flattened into the child's folder.
							Dim entryPath As String = $"{destinationDirectory}\{entry.Name}"

							' don't overwrite NEW files
							If Not File.Exists(entryPath) OrElse File.GetLastWriteTime(entryPath) < zipLastWriteTime Then
								entry.ExtractToFile(entryPath, True)
							End If
						Next
					End Using
				End If
			Next
		End Sub

		''' <summary>
		''' Starts from a Fail result with NaN FoS and probability, and upgrades it only as each
		''' check passes.
		''' </summary>
		Public Function AfterOne(resultPath As String) As ModelResult
			log.Info("Processing one SOLROTOR aspect...")

			Dim result As New ModelResult() With {
				.Status = ChildResultStatus.Fail,
				.MinFos = Single.NaN,
				.MinP = Single.NaN
			}

			If Not File.Exists(resultPath) Then
				Return result
			End If

			Dim resultModel As New LanroRenModel()

			' we can get here before the solution file is completely written out
			Dim maxTries As Integer = 59
			' Runs 0 To 59, so Read gets 60 tries one second apart; success leaves the loop at
			' once.
			For tryCount As Integer = 0 To maxTries
				Try
					resultModel.Read(resultPath)
				Catch ex As Exception
					' we tried sixty times over a minute.  give up
					If tryCount = maxTries Then
						Return result
					End If
					Thread.Sleep(1000)
					Continue For
				End Try

				' no exception? let it roll
				Exit For
			Next

			' This ID becomes the key shared by the entity and its trial slips in the
			' dictionaries.
			Dim globalIndex As Integer = parentModel.svFEModelDataSource.GetUniqueIndexID()

			Dim oneAspectSolutions2d As List(Of Slope_DEF.OneSlipSurface) = Nothing
			Dim oneAspectSolutions3d As List(Of Slope_DEF.OneSlipSurface_3D) = Nothing

			' Only the first group of 2D and of 3D trial slips in the file is used.
			Dim reader As New TrialSlipReader(resultPath)
			If reader.Read() = True Then
				If Not reader.Groups2d.IsNullOrEmpty() Then
					oneAspectSolutions2d = reader.Groups2d(0).Item2
				End If
				If Not reader.Groups3d.IsNullOrEmpty() Then
					oneAspectSolutions3d = reader.Groups3d(0).Item2
				End If
			End If

			Dim childModelName As String = Path.GetFileNameWithoutExtension(resultPath)

			Dim BEDataSource As SYMENIASlopeBackEndDataSource = resultModel.svBEModelDataSource?.svBESlopeDataSource

			' Fails when the back-end data is missing or when neither the 2D nor the 3D list has
			' any slips.
			If resultModel.svBEModelDataSource Is Nothing OrElse BEDataSource Is Nothing OrElse
					(oneAspectSolutions2d.IsNullOrEmpty() AndAlso oneAspectSolutions3d.IsNullOrEmpty()) Then
				result.Status = ChildResultStatus.Fail
				Return result
			End If

			' A file with back-end data but no child info is reported as NotSolrotor rather than
			' as a failure.
			If BEDataSource.SolrotorChildInfo Is Nothing Then
				result.Status = ChildResultStatus.NotSolrotor
				Return result
			End If

			Dim rawSlips = New List(Of Slope_DEF.UnifiedSlipDescriptor)
			If is3d Then
				rawSlips.AddRange(oneAspectSolutions3d.Select(Function(s) New Slope_DEF.UnifiedSlipDescriptor(s)))
			Else
				rawSlips.AddRange(oneAspectSolutions2d.Select(Function(s) New Slope_DEF.UnifiedSlipDescriptor(s)))
			End If

			Dim validSlips As New List(Of Slope_DEF.UnifiedSlipDescriptor)
			' Keeps slips with a valid FoS strictly between 0 and 1000; for example, 1.35 passes
			' but -1 and 1000 do not. The query is lazy and is not sorted yet.
			Dim validSortedSlips = rawSlips.Where(Function(s) s.ValidFos AndAlso s.Fos > 0 AndAlso s.Fos < 1000)

			Dim rotationAngle As Double = 0

			If validSortedSlips.Count = 0 Then
				result.Status = ChildResultStatus.NoValidSlips
			Else
				If settings.LimitMaxSlipsToKeep AndAlso settings.MaxSlipsToKeep > 0 Then
					' Within each method keeps the MaxSlipsToKeep lowest FoS values; with a limit
					' of 2 and FoS 1.4, 1.1 and 1.9, it keeps 1.1 and 1.4.
					validSortedSlips = validSortedSlips.GroupBy(Function(s) s.MethodIndex).SelectMany(Function(methodGroup) methodGroup.OrderBy(Function(s) s.Fos).Take(settings.MaxSlipsToKeep))
				End If

				result.Status = ChildResultStatus.Success

				' The lowest-FoS slip supplies the rotation angle that orients the plane in 3D.
				Dim [shared] As Slope_DEF.UnifiedSlipDescriptor = WhereMinimized(validSortedSlips, Function(s) s.Fos, Double.MaxValue)
				If is3d Then
					rotationAngle = [shared].Slip3d.RotationAngle
				End If
				validSlips = validSortedSlips.ToList()
				If settings.KeepOnlyValidSlips = False Then
					' Invalid or non-positive slips go after the valid ones. Valid slips with FoS
					' of 1000 or more fall into neither group and are dropped.
					validSlips.AddRange(rawSlips.Where(Function(s) s.ValidFos = False OrElse s.Fos <= 0))
				End If
			End If

			Dim childData As ChildInfo = BEDataSource.SolrotorChildInfo
			Dim plane As Geometry.Plane3d = childData.Plane

			' With automatic orientation, the normal is set to +Y or -Y by the sign of Right.X,
			' then turned about Z by the negative of the critical slip's angle.
			If is3d AndAlso rotationAngle <> 0 AndAlso childData.SlipEntity.AutomaticOrientation Then
				plane.Normal = If(childData.Plane.Right.X >= 0, New Geometry.Vector3d(0, 1, 0), New Geometry.Vector3d(0, -1, 0))
				plane.Normal.RotateZ(-rotationAngle)
			End If

			Dim entity = New SolrotorResult(globalIndex, plane, childModelName, childData.SlipEntity.UserPrefix, validSlips)
			entity.RotationOrigin = childData.RotationOrigin
			entity.StoredSlopeDirection = childData.SlopeDirection
			' The inverse of the to-local transform maps local plane coordinates back to global
			' ones, and the geometry cache is rebuilt from it.
			entity.InverseTransform = New Geometry.Matrix4d(entity.Plane.GetTransformToLocalCoords())
			entity.InverseTransform.Invert()
			entity.RebuildGeometryCache()

			Dim slopeSettings As AnalysisSettings = parentModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings
			If BEDataSource.ProbabilityResultsFoS IsNot Nothing Then
				entity.FailureProbability = New Double(slopeSettings.TotalSelectedMethods() - 1) {}
			End If
			entity.MFFoS = New List(Of Slope_DEF.MF_FoS)

			' MFFoS always gets exactly one entry per selected method, an empty MF_FoS when the
			' child has none, because CollectResults indexes it by i.
			For i As Integer = 0 To slopeSettings.TotalSelectedMethods() - 1
				Dim validIndex As Constant.METHOD_INDEX = slopeSettings.validMethodIndex(i)
				Dim faceResult = BEDataSource.FOSAnalysisMethod(validIndex)
				If faceResult IsNot Nothing AndAlso faceResult.Count > 0 Then
					Dim fos As Slope_DEF.MF_FoS = faceResult(0)
					entity.MFFoS.Add(fos)
					Dim value As Double = fos.Get_FoS(validIndex)
					' The first valid positive value replaces NaN; after that only lower values
					' replace it.
					If fos.ValidFoS AndAlso value > 0 AndAlso (result.MinFos.IsNaN() OrElse value < result.MinFos) Then
						result.MinFos = CSng(value)
					End If
				Else
					entity.MFFoS.Add(New Slope_DEF.MF_FoS())
				End If

				Dim criticalResults = BEDataSource.CriticalMassList
				If criticalResults IsNot Nothing AndAlso criticalResults.Count > i Then
					Dim thisResult As SlidingMass2D = DirectCast(criticalResults(i), SlidingMass2D)
					SyncLock criticalMasses
						' An empty slot always takes the child's mass; otherwise a valid mass
						' replaces it only when its FoS for this method is lower.
						If criticalMasses(i) Is Nothing OrElse (thisResult.MFFoS.ValidFoS AndAlso thisResult.MFFoS.Get_FoS(validIndex) < criticalMasses(i).MFFoS.Get_FoS(validIndex)) Then
							criticalMasses(i) = thisResult
						End If
					End SyncLock
				End If

				Dim criticalResult3ds As List(Of SlidingMass3D) = BEDataSource.CriticalMass3DList
				If criticalResult3ds IsNot Nothing AndAlso criticalResult3ds.Count > i Then
					Dim thisResult As SlidingMass3D = criticalResult3ds(i)
					SyncLock criticalMasses3d
						If criticalMasses3d(i) Is Nothing OrElse (thisResult.MFFoS.ValidFoS AndAlso thisResult.MFFoS.Get_FoS(validIndex) < criticalMasses3d(i).MFFoS.Get_FoS(validIndex)) Then
							criticalMasses3d(i) = thisResult
						End If
					End SyncLock
				End If

				If BEDataSource.ProbabilityResultsFoS IsNot Nothing Then
					entity.FailureProbability(i) = BEDataSource.ProbabilityResultsFoS.PF(i)
					' MinP tracks the lowest failure probability across the selected methods.
					If result.MinP.IsNaN() OrElse BEDataSource.ProbabilityResultsFoS.PF(i) < result.MinP Then
						result.MinP = CSng(BEDataSource.ProbabilityResultsFoS.PF(i))
					End If
				End If
			Next

			' This one lock also guards both trial dictionaries, because they are updated together
			' with the entity list.
			SyncLock resultEnts
				resultEnts.Add(entity)
				If is3d Then
					trials3d(globalIndex) = validSlips.Select(Function(d) d.Slip3d).ToList()
				Else
					trials2d(globalIndex) = validSlips.Select(Function(d) d.Slip2d).ToList()
				End If
			End SyncLock

			Return result
		End Function

		Public Function CollectResults() As LanroRenModel
			log.Info("Collecting SOLROTOR results...")
			' The output copies the parent but gets a fresh back-end source and has its FE data
			' removed once it has been copied into the back end.
			outModel = New LanroRenModel(parentModel)
			outModel.svBEModelDataSource = New SYMENIAAcuMeshDataSource()

			' For coupled models the mesh is taken from the existing .SVA, if one exists.
			If parentModel.svFEModelDataSource.IsCoupledModel() AndAlso File.Exists(svaPath) Then
				Dim meshModel As LanroRenModel
				meshModel = New LanroRenModel()
				meshModel.Read(svaPath)
				outModel.svBEModelDataSource.svBEMeshDataSource = meshModel.svBEModelDataSource.svBEMeshDataSource
			End If

			Dim BEDataSource As New SYMENIASlopeBackEndDataSource(Constant.TotalMethodNumber, GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION)
			outModel.svBEModelDataSource.svBESlopeDataSource = BEDataSource
			BackEnd.GeneralCode.CopyFEDataIntoBE(parentModel.svFEModelDataSource, BEDataSource)
			BEDataSource.SlipOutlinesAreOffsets = True
			outModel.svFEModelDataSource = Nothing

			BEDataSource.UserEntities = New EntityCollection()
			For Each resultEntity As SolrotorResult In resultEnts
				BEDataSource.UserEntities.Add(resultEntity)
			Next

			Const FoSDefaultMax As Single = 6.0
			Const FoSDefaultMin As Single = 0.0
			Dim validResults = resultEnts.Where(Function(e) e.ValidSortedSlips IsNot Nothing AndAlso e.ValidSortedSlips.Count > 0)
			' Compares the first slip of each entity with valid slips, and the lowest FoS among
			' these picks the method shown by default.
			Dim result As Slope_DEF.UnifiedSlipDescriptor = validResults.Select(Function(e) e.ValidSortedSlips.First()).OrderBy(Function(s) s.Fos).FirstOrDefault()
			If result IsNot Nothing Then
				BEDataSource.methodIndex_To_Show = result.MethodIndex
			End If

			If is3d Then
				BEDataSource.CriticalMass3DList = New List(Of SlidingMass3D)()
			Else
				BEDataSource.CriticalMassList = New ArrayList()
			End If

			For i As Integer = 0 To parentModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.TotalSelectedMethods() - 1
				Dim methodIndex As Constant.METHOD_INDEX = parentModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.validMethodIndex(i)
				' For each method, the entity with the lowest valid positive FoS supplies element 0
				' of that method's result.
				Dim resultEntity = resultEnts.Where(Function(e) e.MFFoS(i).ValidFoS AndAlso e.MFFoS(i).Get_FoS(methodIndex) > 0).OrderBy(Function(e) e.MFFoS(i).Get_FoS(methodIndex)).FirstOrDefault()
				If resultEntity IsNot Nothing Then
					' Overwrites element 0 of the method's existing FoS list and does not add to
					' it.
					BEDataSource.FOSAnalysisMethod(methodIndex)(0) = resultEntity.MFFoS(i)
				End If

				' Empty slots are skipped, so list positions may not line up with method indices
				' when a method had no critical mass.
				If Not is3d AndAlso criticalMasses(i) IsNot Nothing Then
					BEDataSource.CriticalMassList.Add(criticalMasses(i))
				End If
				If is3d AndAlso criticalMasses3d(i) IsNot Nothing Then
					BEDataSource.CriticalMass3DList.Add(criticalMasses3d(i))
				End If
			Next

			If is3d Then
				BEDataSource.ActiveColumnContour = New ActiveColumnContourSettings()
				BEDataSource.ActiveColumnContour.Initialize(BEDataSource.CriticalMass3DList, parentModel.svFEModelDataSource)
			End If

			' The FoS contour range is clamped to 0 to 6; for example, slips from 0.8 to 9.2 give
			' a range of 0.8 to 6.
			Dim bestFos = validResults.SelectMany(Function(s) s.ValidSortedSlips)
			If bestFos.Count > 0 Then
				Dim minFos As Single = bestFos.Min(Function(s) s.Fos)
				Dim maxFos As Single = bestFos.Max(Function(s) s.Fos)
				BEDataSource.FoSContourSetting.DataMinValue = Math.Max(minFos, FoSDefaultMin)
				BEDataSource.FoSContourSetting.DataMaxValue = Math.Min(maxFos, FoSDefaultMax)
				BEDataSource.FoSContourSetting.blnMaxValueSet = True
				' The 24 levels start at the smaller of 5 and the data minimum, so a minimum above
				' 5 still starts the levels at 5.
				BEDataSource.FoSContourSetting.ContourLevels = Algorithms.LevelCalculations.GenerateLevels(Math.Min(5, BEDataSource.FoSContourSetting.DataMinValue), BEDataSource.FoSContourSetting.DataMaxValue, 24).ToArray()
			End If

			Return outModel
		End Function

		Public Sub WriteSolution()
			log.Info("Writing SOLROTOR solution...")

			Dim slipWriter = New TrialSlipWriter(svaPath)

			If is3d Then
				' Each group is written under its entity's global index, matching the IDs held by
				' the entities.
				For Each [group] In trials3d
					slipWriter.Add([group].Key, [group].Value)
				Next
			Else
				For Each [group] In trials2d
					slipWriter.Add([group].Key, [group].Value)
				Next
			End If

			' Once written, the entities drop their slip surfaces, so later code must not rely on
			' them.
			slipWriter.Write()
			For Each entity In resultEnts
				entity.SlipSurfaces = Nothing
			Next
		End Sub

		Public Shared Function GetSvaPathForModel(modelPath As String) As String
			Dim parentInfo As DirectoryInfo = Directory.GetParent(modelPath)
			Dim modelName As String = Path.GetFileNameWithoutExtension(modelPath)
			' For example, dir\model.svm maps to dir\model.SVA in the same folder.
			Return Path.Combine(parentInfo.FullName, modelName & ".SVA")
		End Function

	End Class

End Namespace
