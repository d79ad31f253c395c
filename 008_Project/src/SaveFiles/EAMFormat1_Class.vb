Imports System.Xml
Imports System.IO
Imports System.Xml.Serialization
Imports VSTManager
Imports System.Windows.Forms
Imports BriteRel
Imports Project.ProjectInterfaces
Imports AudioEngine
Imports Project.SaveFiles
Imports GlobalDefinitions
Imports GlobalDefinitions.Vsts
Namespace SaveFiles
	Partial Public Class EAMFormat1
		''' <summary>
		''' Written as the first element under the root by SaveToFile and compared exactly by
		''' LoadFromFile, which rejects a file whose Format text differs.
		''' </summary>
		Public Shared Format As String = "EAMFormat01"
		Public VideoInfo As VideoInfo_SaveData

		''' <summary>
		''' Pairs each project channel ID with the ID it gets in the file. CreateFileData fills it
		''' and utilGetNewID reads it. As a Protected field it is not written by XmlSerializer, so
		''' it exists only during a save.
		''' </summary>
		Protected NewIDsArray() As NewChannelIDs
		''' <summary>
		''' Filled by LoadChannelFX with saved effect ID to new effect ObjectID pairs, across all
		''' channels of one load, so that UtilGetVstID can re-point plug-in automation curves.
		''' </summary>
		Protected NewVstIDs As New List(Of NewID_Class)
		Protected FileLoaded As Boolean

		Const CurrentMinorVersion As Integer = 2
		''' <summary>
		''' Stamped with CurrentMinorVersion just before serializing. A file without this element
		''' keeps 0, which LoadChannelFX treats as a file that holds no effect types.
		''' </summary>
		Public MinorVersion As Integer = 0
		Public ChannelsOrder As New List(Of Long)
		''' <summary>
		''' GetIDCounter increments before returning, so on a fresh instance the first issued ID is
		''' 101. After a load it holds the last ID issued at save time.
		''' </summary>
		Public IDCounter As Long = 100
		Public BPM As Double


		Public TimeSignature As Double
		Public AudioChannelsList As New List(Of AudioChannel)
		Public ProjectSettings As Project_Settings
		Public SavePath As String
		Public ExportTagSettings As Export.FileTagInfo

		Public TrackEditorAlign As Double
		''' <summary>
		''' Screen DPI at save time. LoadDataToProject scales channel heights by the current DPI
		''' divided by this value.
		''' </summary>
		Public SaveFileDPI As Integer

		<XmlIgnore()>
		Public TrackEditor As iTrackEditorForm
		Protected wProject As ProjectClass
		''' <summary>
		''' Set only by LoadFromFile. FixAudioPath and every effect status path are built from it,
		''' so LoadDataToProject expects an instance returned by LoadFromFile.
		''' </summary>
		Protected ProjectFilePath As String
		<XmlIgnore()>
		Private IgnoreFileMissing As Boolean = False
		<XmlIgnore()>
		Private ReplacedFiles As New ReplacedFilesClass
		''' <summary>
		''' Folder of the last replacement file the user picked. FixAudioPath looks there first for
		''' other missing files with the same name.
		''' </summary>
		Private PrevReplacePath As String = ""
		Private MissingClips As New List(Of AudioEngine.WaveEventClass)

		''' <summary>
		''' Case-insensitive map from missing paths to the replacement paths chosen for them.
		''' Entries are only appended, and WasFileReplaced returns the earliest match.
		''' </summary>
		Private Class ReplacedFilesClass
			Dim filelist As New List(Of FileHolder)
			Private Class FileHolder
				Public OriginalPath As String
				Public NewPath As String
			End Class
			Public Function WasFileReplaced(SrcFile As String, ByRef NewPath As String) As Boolean
				For Each item As FileHolder In filelist
					If StrComp(item.OriginalPath, SrcFile, CompareMethod.Text) = 0 Then
						NewPath = item.NewPath
						Return True
					End If
				Next
				Return False
			End Function
			Public Sub FileReplaced(SrcFile As String, NewPath As String)
				Dim tmpHolder As New FileHolder
				tmpHolder.OriginalPath = SrcFile
				tmpHolder.NewPath = NewPath
				filelist.Add(tmpHolder)
			End Sub
		End Class
#Region "Save Data Classes"
		''' <summary>
		''' Returns False if writing the XML fails. Problems with the FX folders are reported by
		''' message box only and do not stop the save.
		''' </summary>
		Public Function SaveToFile(FilePath As String, Project As ProjectClass) As Boolean
			Try
				If Not Directory.Exists(Project.Paths.FXDataPath) Then
					Directory.CreateDirectory(Project.Paths.FXDataPath)
				End If
			Catch ex As Exception
				MsgBox("Error creating FX Data folder. Fx status won't be saved", , "Save")
			End Try

			SavePath = FilePath
			' Called outside the Try, so an exception from CreateFileData, such as utilGetNewID's
			' "ID not found", reaches the caller before any file is opened.
			CreateFileData(Project, FilePath)
			Dim writer As XmlWriter
			Try
				'Seccion para guardar como XML
				Dim xmlWriterSettings As New XmlWriterSettings

				xmlWriterSettings.Indent = True
				xmlWriterSettings.Encoding = System.Text.Encoding.UTF8
				writer = XmlWriter.Create(FilePath, xmlWriterSettings)
				'guarda formato del ProjectClass
				writer.WriteStartDocument()
				writer.WriteStartElement("DalneZo_Project")
				writer.WriteElementString("Format", Format)

				' Set before serializing so the written file records the current minor version.
				MinorVersion = CurrentMinorVersion

				Dim serializer As New System.Xml.Serialization.XmlSerializer(Me.GetType)
				' Only public fields are written, and the XmlIgnore fields are skipped, so the ID
				' maps, paths and dialog state stay out of the file.
				serializer.Serialize(writer, Me)
				' Close also ends the still-open DalneZo_Project element and flushes the file.
				writer.Close()

				' The project is marked unchanged only after a complete write.
				Project.FileChanged = False
				Return True
			Catch ex As Exception
				' writer is Nothing if XmlWriter.Create itself failed.
				If writer IsNot Nothing Then writer.Close()
				Return False
			End Try
		End Function

		''' <summary>
		''' Returns Nothing after any failure: no root element, a missing or wrong Format element,
		''' or a deserialization error. Errors are shown in a message box.
		''' </summary>
		Public Shared Function LoadFromFile(FilePath As String) As EAMFormat1
			Dim res As EAMFormat1 = Nothing
			Dim fs As XmlTextReader = Nothing

			Try
				fs = New XmlTextReader(FilePath)
				' With no resolver, external DTDs or entities referenced by the file are not
				' fetched.
				fs.XmlResolver = Nothing
				' Skips the XML declaration and anything else that comes before the root element.
				' If the root never appears, EOF ends the loop.
				While Not fs.IsStartElement("DalneZo_Project") And Not fs.EOF
					fs.Read()
				End While

				'check format
				fs.Read() 'read element
				' Indented files put whitespace nodes between elements. These are skipped so that
				' the next node tested is the Format element.
				While fs.NodeType = Xml.XmlNodeType.Whitespace And Not fs.EOF
					fs.Read()
				End While
				If fs.EOF Then
					Return Nothing
				End If

				If fs.NodeType = Xml.XmlNodeType.Element Then
					' ReadString consumes the Format element's text.
					Dim str As String = fs.ReadString
					If str <> Format Then
						MsgBox("Invalid format: " & str, MsgBoxStyle.Critical, "Error")
						Return Nothing
					End If
				Else
					Return Nothing
				End If


				' Moves the reader on toward the serialized EAMFormat1 element, which Deserialize
				' reads from there.
				fs.Read()


				Dim serializer As New XmlSerializer(GetType(EAMFormat1))
				res = serializer.Deserialize(fs)
				fs.Close()

				' FileLoaded and ProjectFilePath are not stored in the file, so they are set here
				' on the returned object.
				res.FileLoaded = True
				res.ProjectFilePath = FilePath
				Return res

			Catch ex As Exception
				MsgBox(ex.Message)
				Return Nothing
			Finally
				If fs IsNot Nothing Then fs.Close()
			End Try
		End Function


		''' <summary>
		''' Every ID written by CreateFileData (channels, clips, automation objects and points)
		''' comes from this one counter, so they are unique across the file.
		''' </summary>
		Protected Function GetIDCounter() As Long
			IDCounter += 1
			Return IDCounter
		End Function
		''' <summary>
		''' Empty hook, called by CreateFileData after the project settings are copied and before
		''' the video data is read.
		''' </summary>
		Protected Overridable Sub CreateFileData_CopySettings(Project As ProjectClass)
		End Sub
		''' <summary>
		''' Builds a copy of the project with fresh IDs and writes VST state files beside it.
		''' Channel and event IDs are replaced, so references between channels (ChannelsOrder,
		''' flagged OutputIDs) are remapped through NewIDsArray at the end.
		''' </summary>
		Protected Sub CreateFileData(Project As ProjectClass, FilePath As String)
			BPM = Project.AudioEngineOBJ.MidiClock.BPM
			' Only the first entry of the time signature list is stored.
			TimeSignature = Project.TimeSignatureList(0).Data(0)
			ProjectSettings = Project.Settings
			TrackEditorAlign = TrackEditor.AlignXValue
			SaveFileDPI = BriteRel.DPI.GetDpiX()
			ExportTagSettings = Project.ExportTagSettings
			CreateFileData_CopySettings(Project)
			VideoInfo = Project.Video.GetSaveData1()

			'volver a restaurar ID's
			ReDim NewIDsArray(Project.AudioChannels.Count)
			' ReDim makes Count + 1 slots, so with 3 channels, slots 0 to 2 are filled and slot 3
			' stays zero.
			Dim NewIDPos As Integer = 0



			'guardar objetos de effectos VST

			Dim fxPath As String = FxInfo.GetWorkFolder(Project, FilePath)

			' Old state files are removed first, so files of effects deleted from the project are
			' not left in the folder. Files that cannot be deleted are skipped silently.
			If fxPath <> "" Then
				'Borrar archivos actuales de effectos
				Dim files As String() = Directory.GetFiles(fxPath)
				For Each File As String In files
					Try
						IO.File.Delete(File)
					Catch ex As Exception

					End Try
				Next
			Else
				MsgBox("Error saving effects settings", , "Save")
			End If


			For Each OrgChn As Project.AudioChannel In Project.AudioChannels
				Dim NewChn As New AudioChannel
				'guardar los channels sin la lista de effectos
				NewChn.ID = GetIDCounter()
				' NewIDPos advances once per channel, in the same order as Project.AudioChannels.
				NewIDsArray(NewIDPos).NewID = NewChn.ID
				NewIDsArray(NewIDPos).OldID = OrgChn.ID

				For Each OrgEv As AudioEngine.WaveEventClass In OrgChn.AudioEngineEvents.EventsList
					Dim NewEv As WaveEventClass = OrgEv.Clone()
					' Events are cloned before taking new IDs, so the live project's events keep
					' their IDs.
					NewEv.ID = GetIDCounter()
					NewChn.EventsList.Add(NewEv)
					' Clip effect entries are keyed by the new event ID. LoadChannelClipFX matches
					' them against the loaded events by that ID.
					If NewEv.FXSettings.FXCount > 0 Then
						'clip fx 
						Dim tmpClipFXList As New ClipFXList_Class
						tmpClipFXList.EventID = NewEv.ID
						For i As Integer = 0 To NewEv.FXSettings.FXCount - 1
							Dim eff As VSTFx = NewEv.FXSettings.FXList(i)
							Dim tmpFxInfo = New ClipFxInfo_Class
							tmpFxInfo.displayName = eff.DisplayName
							tmpFxInfo.dllPath = eff.Info.dllPath
							tmpFxInfo.effectVersion = eff.Info.effectVersion
							tmpFxInfo.ID = eff.ObjectID
							tmpFxInfo.bypass = eff.Bypass
							tmpFxInfo.effectType = eff.EffectType
							' Gives a name such as ev102-plugin.55 for event 102 and effect 55.
							' Only the file name is kept in SavePath, so the project folder can
							' move.
							Dim Status As String = tmpFxInfo.GetVstStatusPath(Project, FilePath, NewEv.ID)
							If Status <> "" Then
								eff.Program_SaveToFile(Status)
								tmpFxInfo.SavePath = Path.GetFileName(Status)
							End If
							tmpClipFXList.FXList.Add(tmpFxInfo)
						Next
						NewChn.ClipFXList.Add(tmpClipFXList)
					End If
				Next

				' Channel effects are skipped when the work folder could not be made, so the
				' channel is saved without effects.
				If fxPath <> "" Then
					'guardar los effectos
					Dim FxSaveError As String = ""

					For Each vst As VSTFx In OrgChn.AudioEngineChannel.FXList
						Dim tmpFx = New FxInfo
						tmpFx.displayName = vst.DisplayName
						tmpFx.dllPath = vst.Info.dllPath
						tmpFx.effectVersion = vst.Info.effectVersion
						tmpFx.ID = vst.ObjectID
						tmpFx.bypass = vst.Bypass
						tmpFx.effectType = vst.EffectType
						NewChn.FXList.Add(tmpFx)
						' An empty status means the folder is missing. The effect is still listed
						' in the file, but its state is not written.
						Dim status As String = tmpFx.GetVstStatusPath(Project, FilePath)
						If status <> "" Then
							vst.Program_SaveToFile(status)
						Else
							FxSaveError += tmpFx.displayName & vbCrLf
						End If
					Next
					If FxSaveError <> "" Then
						MsgBox("Error saving effects settings: " & vbCrLf & FxSaveError, , "Error")
					End If
				End If

				'save automation
				For Each orgAuto As AudioEngine.AutomationClass In OrgChn.AudioEngineChannel.AutomationObjs
					' Each curve is cloned and given new IDs for itself and its points. Its colour
					' is stored as an HTML string, which LoadChannelAutomation converts back.
					Dim tmpAuto As AudioEngine.AutomationClass = orgAuto.Clone
					tmpAuto.ID = GetIDCounter()

					For Each tmpP In tmpAuto.Points
						tmpP.ID = GetIDCounter()
					Next
					' A plug-in parameter curve keeps its effect's ID, which the load maps to the new effect.
					tmpAuto.HTMLColor = ColorTranslator.ToHtml(orgAuto.Color)

					NewChn.AutomationList.Add(tmpAuto)
				Next

				With NewChn
					.InputID = OrgChn.InputDeviceID
					.InputName = OrgChn.FullInputName
					.IsMusicChannel = OrgChn.IsMusicChannel
					.IsVideoAudio = OrgChn.IsVideoAudio
					.Name = OrgChn.ChannelName
					.OutputID = OrgChn.OutputDeviceID
					.OutputName = OrgChn.FullOutputName
					.Pan = OrgChn.Pan
					.Trim = OrgChn.Trim
					.Type = OrgChn.Type
					.Volume = OrgChn.Volume
					.VoiceRemoval = OrgChn.VoiceRemoval
					.EventsColorRGB = OrgChn.EventsColorRGB
					.TitleColorIndex = OrgChn.TitleColorIndex
					.ChannelHeight = OrgChn.HeightPixels
					.Muted = OrgChn.Mute
					.Solo = OrgChn.Solo
					.Record = OrgChn.Record
					.MonitorInput = OrgChn.MonitorInput
				End With

				AudioChannelsList.Add(NewChn)
				NewIDPos += 1
			Next

			'save channels order
			For Each orgID As Long In Project.ChannelsOrder
				' Each saved order entry is an old channel ID mapped to its new one. If an ID has
				' no channel, utilGetNewID throws.
				ChannelsOrder.Add(utilGetNewID(orgID))
			Next

			'salvar direcciones de duplicación 
			For Each chn As EAMFormat1.AudioChannel In AudioChannelsList
				' An OutputID carrying the &H1000000000000 flag holds a channel ID in its low
				' bits. Example: flag + 5, where channel 5 was renumbered 101, becomes flag + 101.
				If chn.OutputID <> -1 AndAlso (chn.OutputID And &H1000000000000) > 0 Then
					'output
					Dim tmpID As Long = chn.OutputID And &HFFFFFFFFFFF
					chn.OutputID = utilGetNewID(tmpID) + &H1000000000000
				End If
			Next
		End Sub

		''' <summary>
		''' Linear search of NewIDsArray. It stops one short of the upper bound, which skips the
		''' unused extra slot made by the ReDim.
		''' </summary>
		Protected Function utilGetNewID(OldID As Long) As Long
			'returns the new ID corresponding to the OldID 
			For i As Integer = 0 To NewIDsArray.GetUpperBound(0) - 1
				If NewIDsArray(i).OldID = OldID Then
					Return NewIDsArray(i).NewID
				End If
			Next

			Throw New Exception("ID not found")
		End Function
		''' <summary>
		''' Returns Nothing if no saved channel has that ID.
		''' </summary>
		Protected Function GetChannel(ID As Long) As AudioChannel
			For Each chn As AudioChannel In AudioChannelsList
				If chn.ID = ID Then
					Return chn
				End If
			Next
			Return Nothing
		End Function
		Partial Public Class AudioChannel
			Public ID As Long
			Public Name As String
			Public OutputID As Long
			Public InputID As Long
			Public OutputName As String
			Public InputName As String
			Public Pan As Double
			Public Trim As Double
			Public Volume As Double
			Public VoiceRemoval As Double
			Public ChannelHeight As Integer
			Public EventsColorRGB As Integer
			Public TitleColorIndex As Integer
			Public Muted As Boolean
			Public Solo As Boolean
			Public Record As Boolean
			Public MonitorInput As Boolean
			Public IsMusicChannel As Boolean
			Public IsVideoAudio As Boolean
			Public Type As Project.AudioChannel.AudioChannelType

			Public FXList As New List(Of FxInfo)
			Public EventsList As New List(Of AudioEngine.WaveEventClass)
			Public AutomationList As New List(Of AudioEngine.AutomationClass)
			Public ClipFXList As New List(Of ClipFXList_Class)
		End Class
		Public Class ClipFXList_Class
			Public EventID As Long
			Public FXList As New List(Of ClipFxInfo_Class)
		End Class

		''' <summary>
		''' Value type, so each element of NewIDsArray is written in place without being created
		''' first.
		''' </summary>
		Protected Structure NewChannelIDs
			Public OldID As Long
			Public NewID As Long
		End Structure
#End Region
		''' <summary>
		''' For each clip, prefers a file of the same name in the project's Audio folder. Otherwise
		''' it keeps the stored path if that exists, reuses an earlier replacement, or asks the
		''' user. A clip is removed from the list when none of these succeeds.
		''' </summary>
		Protected Sub FixAudioPath(chn As EAMFormat1.AudioChannel)
			Dim PathDir As String = IO.Path.GetDirectoryName(ProjectFilePath)
			Dim AudioPath As String = PathDir & "\Audio"
' Removing a clip invalidates the For Each enumerator, so the scan restarts from here. Clips kept
' earlier pass again without prompting.
LoadVerifyPaths:
			For Each clip In chn.EventsList
				Dim AudioFile As String = AudioPath
				' When the clip already sits in the Audio folder, AudioFile stays the folder path
				' itself. File.Exists rejects that, so the clip's own path is checked next.
				If StrComp(IO.Path.GetDirectoryName(clip.FilePath), AudioPath, CompareMethod.Text) <> 0 Then
					AudioFile = AudioPath & "\" & IO.Path.GetFileName(clip.FilePath)
				End If


				If IO.File.Exists(AudioFile) Then
					clip.FilePath = AudioFile
				ElseIf Not IO.File.Exists(clip.FilePath) Then
					Dim removeFile As Boolean = True
					Dim ReplaceFile As String = ""
					' A path already replaced during this load is reused without asking again.
					If ReplacedFiles.WasFileReplaced(clip.FilePath, ReplaceFile) Then
						clip.FilePath = ReplaceFile
						removeFile = False
					ElseIf Not IgnoreFileMissing Then
						' After one replacement, other missing files are first looked for by name
						' in the same folder, with no dialog.
						If PrevReplacePath <> "" Then
							Dim NewLocation As String = PrevReplacePath
							NewLocation = NewLocation & "\" & IO.Path.GetFileName(clip.FilePath)
							If File.Exists(NewLocation) Then 'Audio in same location as one replaced before
								ReplacedFiles.FileReplaced(clip.FilePath, NewLocation)
								clip.FilePath = NewLocation
								removeFile = False
								Continue For
							End If
						End If

						Dim dlg As New dlgFileNotFound
						dlg.MissingFile = clip.FilePath
						' OK records the replacement and its folder. Cancel and Ignore both leave
						' removeFile True, so the clip is dropped.
						Select Case dlg.ShowDialog
							Case Windows.Forms.DialogResult.OK
								PrevReplacePath = Path.GetDirectoryName(dlg.ReplacementFile)
								ReplacedFiles.FileReplaced(clip.FilePath, dlg.ReplacementFile)
								clip.FilePath = dlg.ReplacementFile
								removeFile = False
							Case Windows.Forms.DialogResult.Cancel
								Exit Select
							Case Windows.Forms.DialogResult.Ignore
								'just ignore this error
								IgnoreFileMissing = True
							Case Else
								Exit Select
						End Select
					End If
					' Reached with removeFile True only when nothing was found or the user
					' declined.
					If removeFile Then
						chn.EventsList.Remove(clip)
						GoTo LoadVerifyPaths
					End If
				End If
			Next
		End Sub
		''' <summary>
		''' Recreates the saved channels in Project under their saved IDs. InspectMode loads only
		''' the channels and clips, without editor settings, effects or automation. Always returns
		''' True and throws when Project is Nothing.
		''' </summary>
		Public Function LoadDataToProject(Project As ProjectClass, OwnerForm As Form, InspectMode As Boolean) As Boolean
			If Project Is Nothing Then
				Throw New Exception("Project is empty")
			End If

			' An inspected project leaves the open editor's settings alone.
			If Not InspectMode Then
				TrackEditor.AlignXValue = TrackEditorAlign
				If ProjectSettings IsNot Nothing Then TrackEditor.UseMultipleInput = ProjectSettings.MultipleInputs
			End If
			wProject = Project
			' Sets the project's main path to the loaded file's folder, which the FX data paths
			' and the Audio folder lookups depend on.
			wProject.Paths.SetMainPath(Path.GetDirectoryName(ProjectFilePath), False)
			'restore project settings values
			If ProjectSettings IsNot Nothing Then
				ProjectSettings.Project = wProject
				wProject.Settings = ProjectSettings
			End If
			If ExportTagSettings IsNot Nothing Then
				Project.ExportTagSettings = ExportTagSettings
			End If
			' A BPM of 0 is read as no saved tempo, so both tempo and time signature keep their
			' current values.
			If BPM <> 0 Then
				wProject.AudioEngineOBJ.MidiClock.BPM = BPM
				wProject.TimeSignatureList(0).Data(0) = TimeSignature
			End If

			'Load Audio Channels

			Dim ResizeFact As Double = 1

			If SaveFileDPI = 0 Then
				'old file...
				SaveFileDPI = 96
			End If
			' Example: saved at 96 DPI and opened at 144 gives a factor of 1.5, so a 100-pixel
			' channel becomes 150.
			ResizeFact = BriteRel.DPI.GetDpiX() / SaveFileDPI
			For Each chn As AudioChannel In AudioChannelsList
				' Made with its own type and ID, so that the engine holds it in the list of its kind.
				Project.Edit.Track.AddCustomAudioTrack(chn.Type, chn.ID, -1)
				' Fetched by the same ID it was created with above.
				Dim newChn As Project.AudioChannel = Project.AudioChannel(chn.ID)
				With newChn
					.ChannelName = chn.Name
					.InputDeviceID = pvGetMatchingInputDevice(chn.InputID, chn.InputName)
					.Pan = chn.Pan
					.Trim = chn.Trim
					.Volume = chn.Volume
					.VoiceRemoval = chn.VoiceRemoval
					.IsVideoAudio = chn.IsVideoAudio
					.EventsColorRGB = chn.EventsColorRGB
					.TitleColorIndex = chn.TitleColorIndex
					.IsMusicChannel = chn.IsMusicChannel
					' Must run before the events list is handed to the engine, because it rewrites
					' or drops clips in chn.EventsList.
					FixAudioPath(chn)
					.AudioEngineEvents.EventsList = chn.EventsList

					'load effects list - cada efecto
					If Not InspectMode Then
						' Order matters: LoadChannelFX fills NewVstIDs, which
						' LoadChannelAutomation reads. Clip effects are matched by event IDs, so
						' they need the events list set just above.
						LoadChannelFX(chn, newChn, Project)
						LoadChannelClipFX(chn, newChn, Project)
						LoadChannelAutomation(chn, newChn, Project)
					End If

					.SetHeight(chn.ChannelHeight * ResizeFact)
				End With
			Next
			' Continues the project's counter past every ID in the file. If the file's counter is
			' 250, new objects start at 251.
			Project.SetIDCounter(IDCounter + 1)
			Project.ChannelsOrder = ChannelsOrder

			' Outputs are set in a second pass, once every saved channel exists, since a flagged
			' OutputID names another channel.
			For Each newChn As Project.AudioChannel In Project.AudioChannels
				Dim chn As AudioChannel = GetChannel(newChn.ID)
				newChn.OutputDeviceID = pvGetMatchingOutputDevice(chn.OutputID, chn.OutputName)
				newChn.AudioEngineEvents.LockEventList()
				newChn.AudioEngineEvents.UnLockEventList()
				newChn.Mute = chn.Muted
				' Solo is only ever switched on here, never cleared.
				If chn.Solo Then newChn.Solo = chn.Solo
				newChn.Record = chn.Record
				newChn.MonitorInput = chn.MonitorInput
			Next

			If VideoInfo IsNot Nothing Then
				Project.Video.LoadData1(VideoInfo)
			End If
			' Cleared here, so pvGetMatchingInputDevice and pvGetMatchingOutputDevice work only
			' during this call.
			wProject = Nothing

			Return True
		End Function
		''' <summary>
		''' A curve with no stored colour shows as blue. A plug-in curve is dropped when its effect
		''' did not load, because UtilGetVstID then returns -1.
		''' </summary>
		Protected Sub LoadChannelAutomation(saveChn As AudioChannel, projectChn As Project.AudioChannel, Project As ProjectClass)
			For Each auto In saveChn.AutomationList
				If auto.HTMLColor <> "" Then
					auto.Color = ColorTranslator.FromHtml(auto.HTMLColor)
				Else
					auto.Color = Color.Blue
				End If
				If auto.AutomationType = AudioEngine.AutomationClass.AutomationType_ENUM.AudioPluginParameter Then
					auto.DestinationID = UtilGetVstID(auto.DestinationID)
					If auto.DestinationID <> -1 Then
						projectChn.Automation.Add(auto)
					End If
				Else
					projectChn.Automation.Add(auto)
				End If
			Next
		End Sub
		''' <summary>
		''' Returns -1 when no effect loaded in this session had that saved ID.
		''' </summary>
		Protected Function UtilGetVstID(OldID As Long) As Long
			For Each item In NewVstIDs
				If item.OldID = OldID Then Return item.NewID
			Next

			Return -1
		End Function
		''' <summary>
		''' Applies only the clip effects of the saved channel whose ID matches projectChn, stopping
		''' at the first match. The two methods below do the same for automation and channel
		''' effects.
		''' </summary>
		Public Sub import_LoadChannelClipFX(projectChn As Project.AudioChannel, Project As ProjectClass)
			For Each saveChn In AudioChannelsList
				If saveChn.ID = projectChn.ID Then
					LoadChannelClipFX(saveChn, projectChn, Project)
					Return
				End If
			Next
		End Sub
		Public Sub import_LoadChannelAutomation(projectChn As Project.AudioChannel, Project As ProjectClass)
			For Each saveChn In AudioChannelsList
				If saveChn.ID = projectChn.ID Then
					LoadChannelAutomation(saveChn, projectChn, Project)
					Return
				End If
			Next
		End Sub
		Public Sub import_LoadChannelFX(projectChn As Project.AudioChannel, Project As ProjectClass)
			For Each saveChn In AudioChannelsList
				If saveChn.ID = projectChn.ID Then
					LoadChannelFX(saveChn, projectChn, Project)
					Return
				End If
			Next
		End Sub

		Protected Sub LoadChannelClipFX(saveChn As AudioChannel, projectChn As Project.AudioChannel, Project As ProjectClass)
			' Set before any clip effect is added to events.
			AudioEngine.AudioClipFX_Settings.ClipFXPool = Project.ClipFXPool
			For Each ClipfxList In saveChn.ClipFXList
				Dim EventID As Long = ClipfxList.EventID
				Dim projectEv As AudioEngine.WaveEventClass = Nothing
				For Each ev In projectChn.AudioEngineEvents.EventsList
					If ev.ID = EventID Then
						projectEv = ev
						Exit For
					End If
				Next
				' Effects for an event that was dropped or not found are skipped.
				If projectEv Is Nothing Then Continue For

				For Each clipFx As ClipFxInfo_Class In ClipfxList.FXList
					Dim eff As VSTFx
					Dim vstName As String = clipFx.dllPath
					' Paths stored with the gf: prefix are rewritten to a GF\ prefix before the
					' effect is looked up.
					If Left(vstName, 3) = "gf:" Then
						vstName = Replace(vstName, "gf:", "GF\", , , CompareMethod.Text)
					End If
					eff = Manager.GetVSTObj(vstName, AE.SampleRate, Project.AudioEngineOBJ.MidiClock)
					If eff IsNot Nothing Then
						If eff.LoadVST(vstName, Project.GetHashCode) Then
							' A version mismatch only warns. The saved state is still loaded into
							' the effect.
							If clipFx.effectVersion <> eff.Info.effectVersion Then
								MsgBox("Not the same effect version: " & vbCrLf & vstName & vbCrLf & vbCrLf & _
									   "Effect settings might not be the same", , "Load effect")
							End If

							Dim VstInfo As VstInfo = Manager.GetVstInfo(vstName)
							If VstInfo IsNot Nothing Then
								eff.DisplayName = clipFx.displayName
								eff.workMode = VSTFx.workMode_Enum.WorkDirectlyWithBuffers                'Initiates VST in Audio Engine
								projectEv.FXSettings.AddVST(eff)
								eff.Init(0, AE.ASIO_BufferSize, AE.SampleRate, False)
								Manager.SetupVSTPresetsPath(eff, VstInfo)
								'Load VST status
								Dim status As String = clipFx.GetVstStatusPath(Project, ProjectFilePath, 0)
								If status <> "" Then status = Path.GetDirectoryName(status)
								' Bypass is restored only when the state file loads. On failure
								' the effect stays with its default state.
								If status = "" OrElse Not eff.Program_LoadFromFile(status & "\" & clipFx.SavePath) Then
								Else
									eff.Bypass = clipFx.bypass
								End If
								projectChn.util_AddVstEvents(eff)
							End If
						End If
					End If
				Next
				' Set for each saved list whose event was found, even if none of its effects
				' loaded.
				projectEv.FXSettings.ChangeFXPathOrderFLAG = True
			Next
		End Sub
		''' <summary>
		''' Loads the saved channel effects in order, recording old-to-new effect IDs. Failed state
		''' loads are gathered into one message shown at the end.
		''' </summary>
		Protected Sub LoadChannelFX(saveChn As AudioChannel, projectChn As Project.AudioChannel, Project As ProjectClass)
			Dim errStr As String = ""

			' Files older than minor version 2 store no effect type. The last Misc_FX effect on
			' the channel becomes Duck after the loop.
			Dim ChannelSidechainFX As VSTFx = Nothing
			For Each savedFx As FxInfo In saveChn.FXList
				Dim eff As VSTFx
				Dim vstName As String = savedFx.dllPath
				If Left(vstName, 3) = "gf:" Then
					vstName = Replace(vstName, "gf:", "GF\", , , CompareMethod.Text)
				End If
				eff = Manager.GetVSTObj(vstName, AE.SampleRate, Project.AudioEngineOBJ.MidiClock)
				If eff IsNot Nothing Then
					If eff.LoadVST(vstName, Project.GetHashCode) Then
						If savedFx.effectVersion <> eff.Info.effectVersion Then
							MsgBox("Not the same effect version: " & vbCrLf & vstName & vbCrLf & vbCrLf & _
								   "Effect settings might not be the same", , "Load effect")
						End If

						Dim VstInfo As VstInfo = Manager.GetVstInfo(vstName)
						If VstInfo IsNot Nothing Then
							eff.DisplayName = savedFx.displayName
							eff.workMode = VSTFx.workMode_Enum.WorkDirectlyWithBuffers                'Initiates VST in Audio Engine
							projectChn.AudioEngineChannel.FXList.Add(eff)
							Manager.SetupVSTPresetsPath(eff, VstInfo)
							'Load VST status
							NewVstIDs.Add(New NewID_Class(savedFx.ID, eff.ObjectID))
							If Not eff.Program_LoadFromFile(savedFx.GetVstStatusPath(Project, ProjectFilePath)) Then
								errStr &= eff.DisplayName & vbCrLf
							Else
								eff.Bypass = savedFx.bypass
							End If
							If MinorVersion >= 2 Then
								eff.EffectType = savedFx.effectType
							Else
								If eff.EffectType = VSTFx.VST_FX_Type.Misc_FX Then
									'obsoleto
									ChannelSidechainFX = eff
								End If
							End If
							projectChn.util_AddVstEvents(eff)
						End If
					End If
				End If
			Next
			' If a channel has several Misc_FX effects, only the last one found is changed.
			If MinorVersion < 2 AndAlso ChannelSidechainFX IsNot Nothing Then
				ChannelSidechainFX.EffectType = VSTFx.VST_FX_Type.Duck
			End If
			If errStr <> "" Then
				MsgBox("Error loading fx settings: " & vbCrLf & errStr, MsgBoxStyle.Exclamation, "Error")
			End If
		End Sub

		''' <summary>
		''' Keeps the saved ID if a device with the same base ID still has the same name. Otherwise
		''' it searches by name, returning -1 when nothing matches.
		''' </summary>
		Protected Function pvGetMatchingInputDevice(DeviceID As Long, DeviceName As String) As Long
			' -1 means no input and is returned unchanged.
			If DeviceID = -1 Then Return DeviceID
			' The mask drops the flag bits, leaving the base device ID to compare with the ASIO
			' list.
			Dim BasicID As Long = DeviceID And &HFFFFFFFFFFF
			For Each item In AE.ASIOInputs
				If item.ID = BasicID Then
					If wProject.Audio.GetInputName(DeviceID) = DeviceName Then
						Return DeviceID
					End If
				End If
			Next
			'check identified ASIO channels
			For i As Integer = 0 To AE.ASIOInputs.Count - 1
				Dim ChnID As AudioEngine.DeviceID = AE.ASIOInputs(i)
				' A saved ID with the &H100000000000 flag is matched only against even-indexed
				' devices, with the flag added before the name is compared.
				If (DeviceID And &H100000000000) <> 0 Then
					If i Mod 2 = 0 Then
						If wProject.Audio.GetInputName(ChnID.ID Or &H100000000000) = DeviceName Then
							Return ChnID.ID Or &H100000000000
						End If
					End If
				Else
					If wProject.Audio.GetInputName(ChnID.ID) = DeviceName Then
						Return ChnID.ID
					End If
				End If
			Next
			Return -1 'No idea what channel is that
		End Function
		''' <summary>
		''' Same matching as pvGetMatchingInputDevice, except for a flagged channel reference and
		''' for its fallbacks: the bare &amp;H100000000000 flag, or 0, instead of -1.
		''' </summary>
		Protected Function pvGetMatchingOutputDevice(DeviceID As Long, DeviceName As String) As Long
			' These were remapped to new channel IDs by CreateFileData, so no device lookup
			' applies.
			If (DeviceID And &H1000000000000) <> 0 Then
				'input/output channel
				Return DeviceID
			End If

			Dim BasicID As Long = DeviceID And &HFFFFFFFFFFF
			For Each item In AE.ASIOOutputs
				If item.ID = BasicID Then
					If wProject.Audio.GetOutputName(DeviceID) = DeviceName Then
						Return DeviceID
					End If
				End If
			Next
			'check identified ASIO channels
			For i As Integer = 0 To AE.ASIOOutputs.Count - 1
				Dim ChnID As AudioEngine.DeviceID = AE.ASIOOutputs(i)
				If (DeviceID And &H100000000000) <> 0 Then
					If i Mod 2 = 0 Then
						If wProject.Audio.GetOutputName(ChnID.ID Or &H100000000000) = DeviceName Then
							Return ChnID.ID Or &H100000000000
						End If
					End If
				Else
					If wProject.Audio.GetOutputName(ChnID.ID) = DeviceName Then
						Return ChnID.ID
					End If
				End If
			Next
			If (DeviceID And &H100000000000) <> 0 Then
				Return &H100000000000
			End If
			Return 0 'No idea what channel is that
		End Function

		Public Class VideoInfo_SaveData
			Public wVideoFile As String
			Public wTotalSnapshots As Integer
			Public wSnapshotsIntervalSecs As Double
			Public wSnapshotCurrentRatio As Double
			Public SnapshotPrefix As String

		End Class
		''' <summary>
		''' Entry of NewVstIDs. It has a constructor so each pair is built in one call.
		''' </summary>
		Protected Class NewID_Class
			Public OldID As Long
			Public NewID As Long

			Public Sub New(OldID As Long, NewID As Long)
				Me.OldID = OldID
				Me.NewID = NewID
			End Sub
		End Class
		Public Class FxInfo
			Public bypass As Boolean
			Public dllPath As String
			Public displayName As String
			Public effectVersion As Integer
			Public effectType As Integer
			Public ID As Long

			''' <summary>
			''' Returns an empty string when the project's FX folder does not exist. Unlike
			''' GetWorkFolder, it never creates the folder.
			''' </summary>
			Public Overridable Function GetVstStatusPath(wProject As ProjectClass, ProjectFile As String) As String
				Dim folder As String = wProject.Paths.FXDataPath & "\" & IO.Path.GetFileNameWithoutExtension(ProjectFile)
				If Not Directory.Exists(folder) Then
					Return ""
				End If
				' The saved effect ID is appended so two instances of the same plug-in get
				' separate files.
				Return folder & "\" & IO.Path.GetFileNameWithoutExtension(Me.dllPath) & "." & ID
			End Function
			''' <summary>
			''' Creates the per-project FX folder when needed. It returns an empty string if
			''' creation fails, which CreateFileData treats as no effects to save.
			''' </summary>
			Public Shared Function GetWorkFolder(wProject As ProjectClass, ProjectFile As String) As String
				Dim folder As String = wProject.Paths.FXDataPath & "\" & IO.Path.GetFileNameWithoutExtension(ProjectFile)
				If Not Directory.Exists(folder) Then
					Try
						Directory.CreateDirectory(folder)
					Catch ex As Exception
						Return ""
					End Try
				End If
				Return folder
			End Function
		End Class
		Public Class ClipFxInfo_Class
			Inherits FxInfo
			Public SavePath As String
			Public Overloads Function GetVstStatusPath(wProject As ProjectClass, ProjectFile As String, EventID As Long) As String
				Dim folder As String = wProject.Paths.FXDataPath & "\" & IO.Path.GetFileNameWithoutExtension(ProjectFile)
				If Not Directory.Exists(folder) Then
					Return ""
				End If
				' Adds an ev{EventID}- prefix, so clip effect state files never collide with
				' channel effect files in the same folder.
				Return folder & "\ev" & EventID & "-" & IO.Path.GetFileNameWithoutExtension(Me.dllPath) & "." & ID
			End Function
		End Class
	End Class
End Namespace
