' Passes audio through unchanged while measuring how loud each of 61 semitone-spaced bands is.
' Init sizes the output buffer, initialises the input chain and builds one band-pass filter per
' MIDI note from 40 to 100. RequestData_Internal copies each input block, and when the block is
' long and loud enough it runs the first ScanAvgSamples values through every band filter and
' raises BandLevelsUpdated with one BandLevelClass per band. Filter history lives in each band and
' carries over between blocks, so Init must run before the first RequestData call. The remaining
' members expose the single Q parameter and the editor form through the host's VST-style
' interface.
Imports AudioEngine.FxUtil
Imports AudioEngine.FxUtil.Functions
Namespace DrateRix
    Public Class FxBandTest
        Inherits VSTFx

        ''' <summary>
        ''' Number of leading buffer entries analysed per block; blocks with fewer requested samples
        ''' are passed through without analysis.
        ''' </summary>
        Public ScanAvgSamples As Integer = 512
        Private frmBandTestObj As frmBandTest 'Has the controls
        Private running As Boolean
        Private WindowFixedSize As Integer
        ''' <summary>
        ''' Last list built by RequestData_Internal; it is replaced only when a block passes the
        ''' loudness test.
        ''' </summary>
        Private BandLevels As List(Of BandLevelClass)

        ''' <summary>
        ''' Per-band scratch buffer: it receives a copy of the block, is filtered in place, then
        ''' measured.
        ''' </summary>
        Private Class BandBufferClass
            Public Buffer() As Single
            Public Length As Integer
            Public CenterFreq As Double

            Public BandPassOBJ As New BandPassClass

            Public Sub New(ByVal BufferSize As Integer)
                ReDim Buffer(BufferSize - 1)
                Me.Length = BufferSize
            End Sub
            Public Sub New(ByVal BufferSize As Integer, ByVal CenterFreq As Double)
                ReDim Buffer(BufferSize - 1)
                Me.Length = BufferSize
                Me.CenterFreq = CenterFreq
            End Sub
            Public Sub New()
            End Sub
        End Class

        Private Bands As List(Of FxBandTest.BandBufferClass)

        ''' <summary>
        ''' Two-pole band-pass filter with gain 1 at Freq and a width set by Q; ProcessBuffer keeps
        ''' past inputs and outputs between calls, so consecutive blocks are filtered as one
        ''' continuous signal.
        ''' </summary>
        Private Class BandPassClass
            Public Q, Freq As Double
            Public Sub Init()

                ' Example: Freq 440 at a 44100 Hz sample rate gives wc ≈ 0.0627 rad, and with Q
                ' 100 alpha ≈ 0.0627 / 200 ≈ 0.000313, so the pass band is very narrow.
                Dim wc As Double = 2 * System.Math.PI * Freq / AE.SampleRate

                c = Math.Cos(wc)
                s = Math.Sin(wc)

                alpha = Math.Sin(wc) / (2 * Q)
                b0 = alpha
                b1 = 0
                b2 = -alpha
                a0 = 1 + alpha
                a1 = -2 * Math.Cos(wc)
                a2 = 1 - alpha

                ' Dividing by a0 normalises the coefficients so the difference equation in
                ' ProcessBuffer can leave a0 out.
                b0 /= a0
                b1 /= a0
                b2 /= a0
                a1 /= a0
                a2 /= a0
                ' Clearing the history makes a re-Init start from silence rather than from the
                ' previous filter's state.
                xmem1 = 0
                xmem2 = 0
                ymem1 = 0
                ymem2 = 0

            End Sub
            Private A, c, s, alpha As Double
            Private b0, b1, b2 As Double
            Private a0, a1, a2 As Double
            Private xmem1 As Double 'x[n-1]
            Private xmem2 As Double 'x[n-2]
            Private ymem1 As Double 'y[n-1]
            Private ymem2 As Double 'y[n-2]
            Public Sub ProcessBuffer(ByVal buffer() As Single)
                Dim buflen As Integer = buffer.Count
                Dim ytemp As Double
                For i As Integer = 0 To buflen - 1

                    ' Difference equation on the current input and two past inputs and outputs;
                    ' the result is written back in place, so the caller's array holds the
                    ' filtered signal afterwards.
                    ytemp = b0 * buffer(i) + b1 * xmem1 + b2 * xmem2 - a1 * ymem1 - a2 * ymem2
                    xmem2 = xmem1
                    xmem1 = buffer(i)

                    ymem2 = ymem1
                    ymem1 = ytemp
                    buffer(i) = ytemp

                Next
            End Sub
        End Class


#Region "Event"
        Public Event BandLevelsUpdated As BandLevelsUpdatedEventHandler
        Public Event FXStart As FXStartEventHandler
        Public Event FXStop As FXStopEventHandler

#End Region

        ''' <summary>
        ''' Info.numParams below comes from ParamNames, which the field initialisers have already
        ''' filled before this body runs, giving 1.
        ''' </summary>
        Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
            MyBase.New(SampleRate, MidiClock)

            EffectType = VST_FX_Type.Misc_FX
            wSampleRate = SampleRate
            InternalEffect = True
            Me.MidiClock = MidiClock
            ObjectID = AE.IDCounter


            Info = New VST_INFO_Class
            Info.CanDO_midiProgramNames = False
            Info.CanDO_receiveVstEvents = False
            Info.CanDO_receiveVstMidiEvent = False
            Info.CanReplacingProcess = True
            Info.dllPath = "gf:BandTest"
            Info.effectName = "BandTest"
            Info.effectVersion = 1
            Info.effectWrittenForVstVersion = 2400
            Info.HasEditor = True
            Info.editorWidth = 310
            Info.editorHeight = 80
            Info.HasTail = True
            Info.isInstrument = False
            Info.numInputs = 1
            Info.numOutputs = 1
            Info.numParams = ParamNames.Count
            Info.numPrograms = 0
            Info.productName = "G.F. BandTest"
            Info.vendorName = "G.F. Software"
            Info.usesProgramChunks = False


            DisplayName = Info.effectName
        End Sub

        ''' <summary>
        ''' The editor is created once and reused; later calls only show it again and bring it to
        ''' the front.
        ''' </summary>
        Public Overrides Sub ShowEditor(ByVal Owner As IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
            If DisplayName = "" Then
            End If

            Dim FormJustCreated As Boolean = False
            If wEditorForm Is Nothing Then
                frmBandTestObj = New frmBandTest
                wEditorForm = frmBandTestObj
                wEditorForm.VST = Me
                frmBandTestObj.VSTBandTest = Me
                wEditorForm.FormBorderStyle = FormBorderStyle.FixedSingle
                wEditorForm.MaximizeBox = False

                ' HasEditor is set True in the constructor, so the custom form is kept; the
                ' generic holder replaces it only when that flag is cleared.
                If Info.HasEditor Then

                Else 'No custom editor , use generic one
                    wEditorForm = New frmVSTHolder
                    wEditorForm.VST = Me
                    wEditorForm.CreateGUI(Me)
                End If

                If OwnerForm IsNot Nothing Then
                    ' Centres the editor over the owner: owner Left 100 and Width 800 with an
                    ' editor Width of 310 give Left 100 + 400 − 155 = 345.
                    wEditorForm.Left = OwnerForm.Left + (OwnerForm.Width / 2) - (wEditorForm.Width / 2)
                    wEditorForm.Top = OwnerForm.Top + (OwnerForm.Height / 2) - (wEditorForm.Height / 2)
                End If

                wEditorForm.Text = DisplayName
                If Bypass Then wEditorForm.btnBypass.Checked = True
                FormJustCreated = True
            End If 'If wEditorForm Is Nothing

            If Not wEditorForm.Visible Then
                If Owner IsNot Nothing Then
                    wEditorForm.Show(Owner)
                Else
                    wEditorForm.Show()
                End If
            End If

            wEditorForm.BringToFront()

            ' Controls are filled only for a freshly created form, and only after it has been
            ' shown.
            If FormJustCreated Then UpdateControls()
        End Sub

        Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
            UpdateParamsToEffectFormat()
        End Sub
        Private Sub UpdateParamsToEffectFormat()
            SyncLock SyncLockOBJ

            End SyncLock
        End Sub

        Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Int64, ByVal RequestedSamples As Integer) As AudioEngine.DataFlow_ParentClass.RequestDataResult

            If workMode = workMode_Enum.RequestData Then
                If Me.InputObj.RequestData(SampleNumber, RequestedSamples) <> RequestDataResult.Valid Then
                    Return RequestDataResult.False
                End If
            End If


            ' Audio is passed through untouched: the output is a copy of the input, and all
            ' filtering below happens in the per-band buffers.
            Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)

            If wByPass Then
                Return RequestDataResult.Valid
            End If

            ' With ScanAvgSamples at 512, a request for 256 samples skips analysis and raises no
            ' event.
            If RequestedSamples < ScanAvgSamples Then Return RequestDataResult.Valid

            With InputObj
                Dim bufferLevel As Double

                Dim PeakSampleI As Integer
                ' PeakSampleI is only a ByRef output here; each per-band call below overwrites it.
                bufferLevel = GetBufferAvgLevel(Buffer, 0, ScanAvgSamples - 1, PeakSampleI)

                ' 20·log10(level) > −40 means an average above 0.01; silence gives log10(0) =
                ' −Infinity, which fails the test. When the test fails, BandLevels keeps its
                ' previous list, which is raised again below, or Nothing if no loud block has come
                ' yet.
                If 20 * Math.Log10(bufferLevel) > -40 Then
                    ' A new list is built for each loud block, so a subscriber holding the
                    ' previous list does not see it change.
                    BandLevels = New List(Of BandLevelClass)(Bands.Count + 5) 'Alloc+5
                    Dim MaxLevel As Double = 0
                    Dim MaxLevelCenterFreq As Double = 0
                    For BandN As Integer = 0 To Bands.Count - 1
                        Dim BB As BandBufferClass = Bands(BandN)
                        With BB
                            ' Only the first ScanAvgSamples entries are filtered, which matches
                            ' the band buffer length set in Init.
                            Array.Copy(Buffer, .Buffer, ScanAvgSamples)
                            .BandPassOBJ.ProcessBuffer(.Buffer)

                            ' Uses the same every-second-entry average as the broadband test,
                            ' taken on the filtered copy; PeakSampleI then holds the index of its
                            ' largest value.
                            Dim BandLevel As Double = GetBufferAvgLevel(BB.Buffer, 0, ScanAvgSamples - 1, PeakSampleI)
                            BandLevels.Add(New BandLevelClass(BandN, BandLevel))
                            BandLevels.Last.Info_BandFreq = Bands(BandN).CenterFreq
                            BandLevels.Last.PeakSampleI = PeakSampleI

                            'Track max
                            If BandLevel > MaxLevel Then
                                MaxLevelCenterFreq = BB.CenterFreq
                                MaxLevel = BandLevel
                            End If
                        End With
                    Next
                End If
            End With

            RaiseEvent BandLevelsUpdated(BandLevels)


            Return RequestDataResult.Valid
        End Function

        ''' <summary>
        ''' Mean absolute value of Buffer(StartI), Buffer(StartI+2) and so on up to EndI; for 0 to
        ''' 511 that is 256 values. PeakI returns the index of the largest one, or stays −1 when
        ''' every value is 0.
        ''' </summary>
        Private Function GetBufferAvgLevel(ByRef Buffer() As Single, ByVal StartI As Integer, ByVal EndI As Integer, ByRef PeakI As Integer) As Double
            PeakI = -1

            Dim Level As Double
            Dim Count As Integer
            Dim PeakLevel As Double = 0

            For i As Integer = StartI To EndI Step 2
                Dim v As Single = Math.Abs(Buffer(i))
                If v > PeakLevel Then
                    PeakLevel = v
                    PeakI = i
                End If

                Level += v
                Count += 1
            Next

            Return Level / Count
        End Function


        Protected Overrides Function LoadVSTinternal(ByVal dllPath As String) As Boolean
            Return True
        End Function

        Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
            wBufferSize = BufferSize_Samples
            wSampleRate = EngineSampleRate

            ' With one output the buffer is still sized for two channels; ReDim takes an upper
            ' bound, so 512 samples give 1025 entries (0 to 1024).
            Dim BufferUpperBound As Integer = BufferSize_Samples * Info.numOutputs
            If Info.numOutputs < 2 Then BufferUpperBound = BufferSize_Samples * 2
            ReDim Buffer(BufferUpperBound)
            If workMode = workMode_Enum.RequestData Then
                ' The input is initialised only in pull mode, and then only when a cascade is
                ' requested or InitializeInputs is set.
                If (InitNextChildObj Or InitializeInputs) Then
                    If Not InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) Then
                        ErrorString = "Error starting InputObj"
                        Return False
                    End If
                End If
            End If

            UpdateParamsToEffectFormat()
            WindowFixedSize = AE.SampleRate / 40

            With Me
                Dim ChunkSize As Integer = Buffer.Length - 1

                ' Bands are rebuilt on every Init, which also resets the history of every filter.
                Bands = New List(Of BandBufferClass)(60)
                Dim Q As Double = 100
                ' Notes 40 to 100 inclusive give 61 bands, each one semitone above the previous.
                For i As Integer = 40 To 100
                    ' Band buffers are ScanAvgSamples long. The centre is rounded to 0.1 Hz,
                    ' so note 40 gives 82.4 Hz and note 100 gives 2637.0 Hz.
                    Bands.Add(New BandBufferClass(ScanAvgSamples, Math.Round(util_Get_MidiNoteFreq440(i), 1)))
                    With Bands.Last
                        .BandPassOBJ.Q = Q
                        .BandPassOBJ.Freq = .CenterFreq
                        .BandPassOBJ.Init()
                    End With
                Next
            End With

            Return True
        End Function
        ''' <summary>
        ''' Equal-temperament frequency with note 69 at 440 Hz: note 81 gives 2^1·440 = 880 Hz and
        ''' note 57 gives 220 Hz.
        ''' </summary>
        Public Shared Function util_Get_MidiNoteFreq440(ByVal NoteN As Integer) As Double
            Return (2 ^ ((NoteN - 69) / 12)) * 440
        End Function

        ''' <summary>
        ''' Listeners are notified before the running flag changes.
        ''' </summary>
        Public Overrides Function Start() As Boolean
            RaiseEvent FXStart()
            running = True
            Return True
        End Function
        Public Overrides Function [Stop]() As Boolean
            RaiseEvent FXStop()
            running = False
            Return True
        End Function
        ''' <summary>
        ''' The editor form is closed only on a full release; a temporary release keeps it.
        ''' </summary>
        Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
            If Not TemporaryRelease Then
                If frmBandTestObj IsNot Nothing Then frmBandTestObj.Close()
                frmBandTestObj = Nothing
            End If
            Return True
        End Function

        ''' <summary>
        ''' Range of the single parameter (Q), used by the denormalised accessors below to convert
        ''' between host values and real units.
        ''' </summary>
        Public Shared MinValues() As Single = New Single() {0.5}
        Public Shared MaxValues() As Single = New Single() {100000}

        Public Event evUpdateControls()


        Private CurProgramIndex As Integer = 0

        Private ParamNames() As String = New String() {"Q"}
        Private ParamLabels() As String = New String() {""}
        ''' <summary>
        ''' ParamNames.Count is 1 and VB array bounds are upper bounds, so this array holds two
        ''' entries.
        ''' </summary>
        Private ParamValues(ParamNames.Count) As Single
        Private ProgramNames() As String = New String() {"Default"}

#Region "VST Compliance"
        Public Overrides ReadOnly Property Program_Count() As Integer
            Get
                ' Reports Info.numPrograms, which the constructor sets to 0.
                Return Info.numPrograms
            End Get
        End Property
        Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
            CurProgramIndex = Index
            UpdateControls()
        End Sub
        Public Overrides ReadOnly Property Program_CurrentProgramIndex() As Integer
            Get
                Return CurProgramIndex
            End Get
        End Property
        Public Overrides ReadOnly Property Program_TotalParams() As Integer
            Get
                Return Info.numParams
            End Get
        End Property
        Default Public Overrides ReadOnly Property Program_GetParamValue(ByVal Index As Integer) As Single
            Get
                Return ParamValues(Index)
            End Get
        End Property

        Public Overrides ReadOnly Property Program_GetProgramName(ByVal Index As Integer) As String
            Get
                Return ProgramNames(Index)
            End Get
        End Property
        Public Overrides ReadOnly Property Program_GetCurrentProgramName() As String
            Get
                Return ProgramNames(CurProgramIndex)
            End Get
        End Property
        ''' <summary>
        ''' Stores the normalised value, runs the parameter hook, then refreshes the editor so that
        ''' a change made by the host shows in the form.
        ''' </summary>
        Public Overrides Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)
            ParamValues(Index) = Param
            ParamChanged(Index, Param)
            UpdateControls()
        End Sub
        Public Overrides ReadOnly Property Program_GetParamName(ByVal Index As Integer) As String
            Get
                Return ParamNames(Index)
            End Get
        End Property
        Public Overrides ReadOnly Property Program_GetParamLabel(ByVal Index As Integer) As String
            Get
                Return ParamLabels(Index)
            End Get
        End Property
        Public Overrides ReadOnly Property Program_GetParamDisplay(ByVal Index As Integer) As String
            Get
                Return ""
            End Get
        End Property
        Public Overrides Function Program_BeginSetProgram() As Boolean
            Return True
        End Function
        Public Overrides Sub Program_EndSetProgram()
            UpdateControls()
        End Sub

        ''' <summary>
        ''' Raises evUpdateControls for whichever form subscribes; the form reads the values back
        ''' itself. Nothing happens when there is no editor.
        ''' </summary>
        Private Sub UpdateControls()
            If Not Info.HasEditor Then Exit Sub
            RaiseEvent evUpdateControls()
        End Sub

        ''' <summary>
        ''' Takes a real-unit value (0.5 to 100000 for Q), normalises it with this parameter's range
        ''' and stores it through Program_SetParameter.
        ''' </summary>
        Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
            Program_SetParameter(Index, NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
        End Sub
        Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
            Get
                Return DeNormalizeValue(Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
            End Get
        End Property

#End Region


        Public Delegate Sub BandLevelsUpdatedEventHandler(ByVal NewLevels As List(Of BandLevelClass))
        Public Delegate Sub FXStartEventHandler()
        Public Delegate Sub FXStopEventHandler()
        Public Class BandLevelClass
            Implements IComparable(Of BandLevelClass)
            Public BandNumber As Integer 'IND
            Public Level As Double 'Dlevel
            Public PeakSampleI As Integer
            Public Info_BandFreq As Double

            ''' <summary>
            ''' The order is reversed, so a higher Level sorts first and sorting a BandLevels list
            ''' puts the loudest band at index 0.
            ''' </summary>
            Public Function CompareTo(ByVal other As FxBandTest.BandLevelClass) As Integer Implements System.IComparable(Of FxBandTest.BandLevelClass).CompareTo
                If Level < other.Level Then
                    Return 1
                ElseIf Level > other.Level Then
                    Return -1
                Else 'Level=other.Level
                    Return 0
                End If
            End Function

            Public Sub New()
            End Sub
            Public Sub New(ByVal BandNumber As Integer, ByVal Level As Double)
                Me.BandNumber = BandNumber
                Me.Level = Level
            End Sub
        End Class
    End Class

End Namespace
