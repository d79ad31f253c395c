' Hosts a native VST 2 plug-in DLL as a node in the engine's data-flow graph. It loads the DLL
' through kernel32, wraps the exported entry point and the AEffect function pointers in delegates,
' and answers the plug-in's host callbacks. The lifecycle runs LoadVST, then Init (which opens the
' plug-in and sets sample rate and block size while it is suspended), then Start, then repeated
' RequestData_Internal calls per audio block, then Stop and Free. Each block pulls audio from
' InputObj and an optional SideChainInput, forwards MIDI as VstEvents through ProcessMidiEvents,
' and writes planar float output into Buffer. Programs are saved and restored either as opaque
' chunks or as raw parameter arrays, and an editor window is idled by a 100 ms timer whose work is
' marshalled onto the UI thread.
Imports System.Runtime.InteropServices.GCHandle
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms
Imports VstConstants

''' <summary>
''' Instances sort by EffectType through CompareTo, so a sorted chain runs Gate before EQ before
''' Compressor and so on, with Duck last.
''' </summary>
Public Class VSTFx
    Inherits DataFlow_ParentClass
    Implements IComparable(Of VSTFx)
    ''' <summary>
    ''' Feature names that HostCallback's audioMasterCanDo case answers with 1, compared
    ''' case-insensitively; any other name gets 0.
    ''' </summary>
    Private HostCanDOs() As String = {"sendVstEvents", "sendVstMidiEvent", "sendVstTimeInfo", "supplyIdle"}

    ''' <summary>
    ''' Holds the editor window while it exists; FormClosed sets it back to Nothing, and EditorIdle,
    ''' EditorTimerPROC and ShowEditor all test it.
    ''' </summary>
    Protected WithEvents wEditorForm As frmVSTHolder
    ''' <summary>
    ''' Kept in a field so the callback handed to the timer stays referenced; the timer is created
    ''' stopped in LoadVSTinternal and ticks every 100 ms only while an editor is open.
    ''' </summary>
    Private EditorTimerDelegate As New TimerCallback(AddressOf EditorTimerPROC)
    Private EditorTimer As System.Threading.Timer

    ''' <summary>
    ''' Native address of the plug-in's AEffect, passed as the first argument to every dispatcher,
    ''' parameter and processing call.
    ''' </summary>
    Private AEffectPTR As IntPtr
    ''' <summary>
    ''' Managed snapshot of the native AEffect, so Init reads it again after setup to pick up a
    ''' changed initialDelay.
    ''' </summary>
    Private AEffect As AEffect
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Private Structure VstMidiEvent
        Public type As Integer
        Public byteSize As Integer
        Public deltaFrames As Integer
        Public flags As Integer
        Public noteLength As Integer
        Public noteOffset As Integer
        Public midiDataByte1 As Byte
        Public midiDataByte2 As Byte
        Public midiDataByte3 As Byte
        Public midiDataByte4 As Byte
        Public detune As Byte
        Public noteOffVelocity As Byte
        Public reserved1 As Byte
        Public reserved2 As Byte
        ''' <summary>
        ''' Sets the header fields the plug-in reads to recognise the event; ProcessMidiEvents calls
        ''' it on every event before filling in the MIDI bytes.
        ''' </summary>
        Sub Init()
            Me.type = VstEventTypes.kVstMidiType
            Me.byteSize = VstMidiEvent_Size
        End Sub
    End Structure
    ''' <summary>
    ''' Signature of the exported entry point: it receives the host callback and returns the AEffect
    ''' pointer. Every delegate here uses Cdecl to match the plug-in's calling convention.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Private Delegate Function VSTPluginMain( _
       ByVal Callback As VSTCALLBACK) _
       As System.IntPtr
    ''' <summary>
    ''' One signature serves both the plug-in's dispatcher and the host callback that the plug-in
    ''' calls back into.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Private Delegate Function VSTCALLBACK( _
        ByVal AEffect As IntPtr, _
        ByVal OpCode As Integer, _
        ByVal Index As Integer, _
        ByVal value As IntPtr, _
        ByVal ptr As IntPtr, _
        ByVal opt As Single) As IntPtr

    ''' <summary>
    ''' Processing signature: Input and Outputs are marshalled as arrays of channel pointers, each
    ''' pointing into a pinned planar float buffer.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Private Delegate Sub AEffectProcessProc( _
        ByVal AEffect As IntPtr, _
        ByVal Input() As IntPtr, _
        ByVal Outputs() As IntPtr, _
        ByVal sampleFrames As Integer)

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Private Delegate Function AEffectSetParameterProc( _
        ByVal AEffect As IntPtr, _
        ByVal Index As Integer, _
        ByVal Value As Single) As IntPtr

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Private Delegate Function AEffectGetParameterProc( _
       ByVal AEffect As IntPtr, _
       ByVal Index As Integer) As Single

    Private SetParameterProc As AEffectSetParameterProc
    Private GetParameterProc As AEffectGetParameterProc
    Private Dispatcher As VSTCALLBACK
    Private processReplacing As AEffectProcessProc
    Private processAccumulate As AEffectProcessProc
    Private pluginMain As VSTPluginMain
    ''' <summary>
    ''' Holds the delegate whose function pointer the plug-in keeps; the field keeps the delegate
    ''' alive, so the garbage collector cannot collect it while native code may still call it.
    ''' </summary>
    Private CallbackPtr As VSTCALLBACK

    ''' <summary>
    ''' Set by EffOpen so that effOpen is sent only once, and checked by Free so that effClose goes
    ''' only to a plug-in that was opened.
    ''' </summary>
    Private EffOpen_Called As Boolean
    ''' <summary>
    ''' Set when the plug-in answers 1 to effIdle during audioMasterNeedIdle; from then on
    ''' EditorIdle also sends effIdle on every timer tick.
    ''' </summary>
    Private Call_effIdle As Boolean
    Public SideChainInput As DataFlow_ParentClass
    Public InputObj As DataFlow_ParentClass
    Public MidiInputs As New List(Of MidiChannel)
    ''' <summary>
    ''' Two alternating sets of native MIDI buffers. VSTEventsPtr holds the VstEvents header plus
    ''' the pointer list, VSTEventArray holds the packed 32-byte events, and VSTEventArraySize holds
    ''' each array's capacity in events. VSTGlobalArraySize is the high-water capacity that both
    ''' sets grow toward, and VSTEventArrayCurBuffer (0 or 1) picks the set for the next call.
    ''' </summary>
    Private VSTEventsPtr(1) As IntPtr
    Private VSTEventArray(1) As IntPtr
    Private VSTEventArraySize(1) As Integer
    Private VSTGlobalArraySize As Integer = 0
    Private VSTEventArrayCurBuffer As Integer
    Public DisplayName As String
    Protected InternalEffect As Boolean = False
    Protected Owner_Hashcode As Integer
    Protected wByPass As Boolean
    ''' <summary>
    ''' Sized like Buffer in Init and never written, so it stays zeroed; it supplies silent output
    ''' in bypass and fills unconnected input slots.
    ''' </summary>
    Private EmptyBuffer() As Single
    Public MidiClock As MidiClock
    Private MidiClock_PrevTempoMap As Integer
    Protected wSampleRate As Integer
    Protected wBufferSize As Integer
    ''' <summary>
    ''' Start sample of the block being processed, reported to the plug-in as samplePos when it asks
    ''' for time info.
    ''' </summary>
    Private CurSamplePosition As Long
    ''' <summary>
    ''' Native VstTimeInfo block returned to the plug-in; it is reallocated on each
    ''' audioMasterGetTime and freed in Free, so a returned pointer stays valid only until the next
    ''' time request.
    ''' </summary>
    Private VSTTimeInfo_Ptr As IntPtr
    ''' <summary>
    ''' Freed turns a second full Free into a no-op. initialized is set by Init and cleared by any
    ''' Free, and RequestData_Internal processes audio only while it is set.
    ''' </summary>
    Private Freed As Boolean = False
    Private initialized As Boolean
    ''' <summary>
    ''' Chooses processReplacing over the accumulating process call. It starts True and is forced
    ''' True by audioMasterCanReplacing, while Init overrides it from the CanReplacing flag for
    ''' plug-ins written for a VST version below 2400.
    ''' </summary>
    Private callProcessReplace As Boolean = True
    Private dbg_InvalidValueWarningDisplayed As Boolean = False
    Public EffectType As VST_FX_Type = VST_FX_Type.Misc_FX
    Public Event BypassChanged(ByVal Sender As VSTFx)
    Public SingleMidiInput As MidiDataFlow_ParentClass
    Public Enum workMode_Enum
        None = 0
        RequestData = 1
        WorkDirectlyWithBuffers = 2
    End Enum
    ''' <summary>
    ''' In RequestData mode, Init chains Init into the inputs and RequestData_Internal pulls from
    ''' InputObj each block. WorkDirectlyWithBuffers skips that pull and uses whatever
    ''' InputObj.Buffer already holds. Init throws while the mode is None.
    ''' </summary>
    Public workMode As workMode_Enum = workMode_Enum.None

    ''' <summary>
    ''' The numeric order of these values is the sort order CompareTo produces.
    ''' </summary>
    Public Enum VST_FX_Type
        Gate = 0
        EQ = 1
        Compressor = 2
        Distortion = 3
        Chorus = 4
        Flanger = 5
        Misc_FX = 6
        Delay = 7
        Reverb = 8
        PostEQ = 9
        Duck = 10
    End Enum

    ''' <summary>
    ''' Records the owner's hash code, then runs the overridable loader; returns False when the DLL
    ''' has no usable entry point or the returned structure fails the magic check.
    ''' </summary>
    Public Function LoadVST(ByVal dllPath As String, _
                            ByVal OwnerHashcode As Integer) As Boolean
        Owner_Hashcode = OwnerHashcode
        Return LoadVSTinternal(dllPath)
    End Function
    ''' <summary>
    ''' Tries the VSTPluginMain export first and falls back to main; both go through ApiInvoke,
    ''' which loads the DLL once into ModuleHandle.
    ''' </summary>
    Protected Overridable Function LoadVSTinternal(ByVal dllPath As String) As Boolean
        pluginMain = ApiInvoke(dllPath, "VSTPluginMain", GetType(VSTPluginMain))
        If pluginMain Is Nothing Then
            pluginMain = ApiInvoke(dllPath, "main", GetType(VSTPluginMain))
        End If
        If pluginMain Is Nothing Then Return False

        CallbackPtr = AddressOf HostCallback
        ' The plug-in instance is created here, and it can call HostCallback during this call, so
        ' CallbackPtr is assigned first.
        AEffectPTR = pluginMain(CallbackPtr)
        AEffect = Marshal.PtrToStructure(AEffectPTR, GetType(VstConstants.AEffect))
        ' Rejects any result whose AEffect lacks the VST magic number before any of its function
        ' pointers are wrapped or called.
        If Not AEffect.magic = VstConstants.kVstMagic Then
            Return False
        End If

        ' Each native function pointer in AEffect is wrapped once in a managed delegate here; the
        ' rest of the class reaches the plug-in only through these delegates.
        Dispatcher = Marshal.GetDelegateForFunctionPointer( _
            AEffect.dispatcher, GetType(VSTCALLBACK))
        processReplacing = Marshal.GetDelegateForFunctionPointer( _
            AEffect.processReplacing, GetType(AEffectProcessProc))
        processAccumulate = Marshal.GetDelegateForFunctionPointer( _
            AEffect.process, GetType(AEffectProcessProc))
        SetParameterProc = Marshal.GetDelegateForFunctionPointer( _
            AEffect.setParameter, GetType(AEffectSetParameterProc))
        GetParameterProc = Marshal.GetDelegateForFunctionPointer( _
            AEffect.getParameter, GetType(AEffectGetParameterProc))

        ' LoadVstInfo fills Info, which later code depends on (chunk mode, parameter count, editor
        ' size, MIDI support), so it must run before the program is saved.
        LoadVstInfo(dllPath)
        ' A due time of Infinite creates the timer stopped; ShowEditor starts it, and closing the
        ' editor stops it again.
        EditorTimer = New System.Threading.Timer(EditorTimerDelegate, Nothing, Timeout.Infinite, 100)
        ' Saves the plug-in's initial program into the temporary file created for this instance;
        ' Free deletes that file.
        Me.Program_SaveToFile(TmpFilePath)
        Return True
    End Function
    ''' <summary>
    ''' Setting the value raises BypassChanged on every assignment, even when the value is
    ''' unchanged; RequestData_Internal reads the backing field each block.
    ''' </summary>
    Public Property Bypass() As Boolean
        Get
            Return Me.wByPass
        End Get
        Set(value As Boolean)
            Me.wByPass = value
            RaiseEvent BypassChanged(Me)
        End Set
    End Property
    ''' <summary>
    ''' Suspend and Resume send effMainsChanged with value 0 and 1, and startProcess and stopProcess
    ''' wrap effStartProcess and effStopProcess. Init and Stop suspend the plug-in, Start resumes
    ''' it, and Free stops and suspends it before closing.
    ''' </summary>
    Private Sub Suspend()
        Dispatcher(Me.AEffectPTR, _
                   VstConstants.AEffectOpcodes.effMainsChanged, _
                   0, _
                   0, _
                   Nothing, _
                   0.0F)
    End Sub
    Private Sub [Resume]()
        Dispatcher(Me.AEffectPTR, _
                   VstConstants.AEffectOpcodes.effMainsChanged, _
                   0, _
                   1, _
                   Nothing, _
                   0.0F)
    End Sub
    Private Sub startProcess()
        Dispatcher(Me.AEffectPTR, _
                   VstConstants.AEffectOpcodes.effStartProcess, _
                   0, _
                   0, _
                   Nothing, _
                   0.0F)
    End Sub
    Private Sub stopProcess()
        Dispatcher(Me.AEffectPTR, _
                   VstConstants.AEffectOpcodes.effStopProcess, _
                   0, _
                   0, _
                   Nothing, _
                   0.0F)
    End Sub

    ''' <summary>
    ''' Returns False if any character has a code below 32 (VstMidiEvent_Size serves as that bound),
    ''' so control characters left by a plug-in disqualify a name; an empty string passes.
    ''' </summary>
    Private Function pvIsValidString(ByVal Str As String) As Boolean
        For c = 0 To Str.Length - 1
            If Asc(Str(c)) < VstMidiEvent_Size Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Queries the plug-in once after loading and fills Info; the rest of the class consults Info
    ''' instead of asking the plug-in again.
    ''' </summary>
    Private Sub LoadVstInfo(ByVal dllPath As String)
        Me.Info.effectWrittenForVstVersion = _
          Dispatcher(Me.AEffectPTR, _
                     VstConstants.AEffectOpcodes.effGetVstVersion, _
                     0, _
                     0, _
                     Nothing, _
                     0.0F)
        Me.Info.numInputs = Me.AEffect.numInputs
        Me.Info.numOutputs = Me.AEffect.numOutputs
        Me.Info.numParams = Me.AEffect.numParams
        Me.Info.numPrograms = Me.AEffect.numPrograms
        Me.Info.initialDelay = Me.AEffect.initialDelay

        Me.Dispatcher_ToString(VstConstants.AEffectOpcodes.effGetEffectName, 0, 0, Me.Info.effectName, 0)
        Me.Dispatcher_ToString(VstConstants.AEffectOpcodes.effGetVendorString, 0, 0, Me.Info.vendorName, 0)
        Me.Dispatcher_ToString(VstConstants.AEffectOpcodes.effGetProductString, 0, 0, Me.Info.productName, 0)

        ' Falls back from the effect name to the product name, then to the DLL file name. For
        ' example, an effect name holding a control character is replaced by a clean product name;
        ' if both names hold one, a file named MyVerb.dll gives MyVerb.
        If Not Me.pvIsValidString(Me.Info.effectName) Then
            If Me.pvIsValidString(Me.Info.productName) Then
                Me.Info.effectName = Me.Info.productName
            Else
                Me.Info.effectName = IO.Path.GetFileNameWithoutExtension(dllPath)
            End If
        End If

        Me.Info.dllPath = dllPath
        ' Each capability is tested by masking the AEffect flags with And; HasEditor stores the
        ' masked value directly, so any nonzero result converts to True.
        Me.Info.isInstrument = ((Me.AEffect.flags And VstConstants.EffectFlags.effFlagsIsSynth) <> 0)
        Me.Info.HasEditor = (Me.AEffect.flags And VstConstants.EffectFlags.effFlagsHasEditor)
        Me.Info.CanReplacingProcess = ((Me.AEffect.flags And VstConstants.EffectFlags.effFlagsCanReplacing) <> 0)
        Me.Info.usesProgramChunks = ((Me.AEffect.flags And VstConstants.EffectFlags.effFlagsProgramChunks) <> 0)
        Me.Info.midiInputChannels = Me.Dispatcher(Me.AEffectPTR, _
                                                  VstConstants.AEffectOpcodes.effGetNumMidiInputChannels, _
                                                  0, _
                                                  0, _
                                                  Nothing, _
                                                  0.0F)

        Dim i As Integer = Me.Dispatcher(Me.AEffectPTR, _
                                       VstConstants.AEffectOpcodes.effGetTailSize, _
                                       0, _
                                       0, _
                                       Nothing, _
                                       0.0F)

        ' HasTail is False only when effGetTailSize returns exactly 1; any other return, including
        ' 0, sets it.
        Me.Info.HasTail = (i <> 1)
        Dim MemPtr As IntPtr
        ' effEditGetRect writes into the 32-byte block a pointer to the plug-in's rectangle, whose
        ' four Int16 values are top, left, bottom and right. With top 0, left 0, bottom 300 and
        ' right 400, the editor is 400 wide and 300 high.
        If Me.Info.HasEditor Then
            MemPtr = Marshal.AllocHGlobal(VstMidiEvent_Size)
            Dim r(10) As Int16
            Me.Dispatcher(Me.AEffectPTR, _
                   VstConstants.AEffectOpcodes.effEditGetRect, _
                   0, _
                   0, _
                   MemPtr, _
                   0.0F)
            Marshal.Copy(Marshal.ReadIntPtr(MemPtr, 0), r, 0, 4)
            Marshal.FreeHGlobal(MemPtr)
            Me.Info.editorWidth = r(3) - r(1)
            Me.Info.editorHeight = r(2) - r(0)
        End If

        ' Asks effCanDo about each capability, passing an ANSI string in native memory; only a
        ' return of exactly 1 counts as support, and each string is freed after its query.
        For Each t In {"receiveVstEvents", "receiveVstMidiEvent", "midiProgramNames"}
            MemPtr = Marshal.StringToHGlobalAnsi(t)

            Dim CanDO As Boolean = False
            If Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effCanDo, 0, 0, MemPtr, 0) = 1 Then
                CanDO = True
            End If
            Select Case t
                Case "receiveVstEvents"
                    Me.Info.CanDO_receiveVstEvents = CanDO
                Case "receiveVstMidiEvent"
                    Me.Info.CanDO_receiveVstMidiEvent = CanDO
                Case "midiProgramNames"
                    Me.Info.CanDO_midiProgramNames = CanDO
            End Select

            Marshal.FreeHGlobal(MemPtr)
        Next
    End Sub
    ''' <summary>
    ''' Gives the plug-in a 512-byte native buffer to write a null-terminated ANSI string into,
    ''' reads it back into Str, frees the buffer and returns the dispatcher's own result.
    ''' </summary>
    Private Function Dispatcher_ToString( _
      ByVal OpCode As Integer, _
      ByVal Index As Integer, _
      ByVal value As Integer, _
      ByRef Str As String, _
      ByVal opt As Single) As Integer
        Dim m As IntPtr = Marshal.AllocHGlobal(512)
        Dispatcher_ToString = Me.Dispatcher(Me.AEffectPTR, OpCode, Index, value, m, opt)
        Str = Marshal.PtrToStringAnsi(m)
        Marshal.FreeHGlobal(m)
    End Function
    ''' <summary>
    ''' Answers requests the plug-in makes to the host. Opcodes not listed here return zero, and so
    ''' do listed cases that have no Return, such as audioMasterAutomate, audioMasterIdle and
    ''' audioMasterNeedIdle.
    ''' </summary>
    Private Function HostCallback( _
        ByVal AEffect As IntPtr, _
        ByVal OpCode As VstConstants.AudioMasterOpcodes, _
        ByVal Index As Integer, _
        ByVal wvalue As IntPtr, _
        ByVal ptr As IntPtr, _
        ByVal opt As Single) As IntPtr

        ' value carries the request flags for audioMasterGetTime; widening it to Long lets the
        ' flag tests below work the same in 32-bit and 64-bit processes.
        Dim value As Long = wvalue.ToInt64
        Select Case OpCode
            Case AudioMasterOpcodes.audioMasterCanDo
                Dim Str As String = Marshal.PtrToStringAnsi(ptr)
                For Each CanDO In HostCanDOs
                    If StrComp(Str, CanDO, CompareMethod.Text) = 0 Then
                        Return New IntPtr(1)
                    End If
                Next
                Return New IntPtr(0)
            Case AudioMasterOpcodes.audioMasterWantMidi
                Return 0
            Case AudioMasterOpcodes.audioMasterCanReplacing
                Me.callProcessReplace = True
                Return New IntPtr(1)
            Case VstConstants.AudioMasterOpcodes.audioMasterAutomate
            Case VstConstants.AudioMasterOpcodes.audioMasterCurrentId
                ' Reports the low 28 bits of ObjectID; for example, an ObjectID of &H12345678 is
                ' reported as &H2345678.
                Return Me.ObjectID And &HFFFFFFFL
            Case VstConstants.AudioMasterOpcodes.audioMasterVersion
                Return 2400
            Case VstConstants.AudioMasterOpcodes.audioMasterIdle
                ' Pumps the Windows message queue on whatever thread the plug-in made the call
                ' from.
                Application.DoEvents()
            Case VstConstants.AudioMasterOpcodes.audioMasterNeedIdle
                If Me.Dispatcher IsNot Nothing Then
                    ' The plug-in asked to be idled; if this first effIdle returns 1, Call_effIdle
                    ' makes EditorIdle keep sending it.
                    If Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effIdle, 0, 0, Nothing, 0.0!) = 1 Then
                        Me.Call_effIdle = True
                    End If
                End If
            Case VstConstants.AudioMasterOpcodes.audioMasterGetTime
                ' The previous block is freed first, so a pointer handed out earlier becomes
                ' invalid at the next time request.
                If Me.VSTTimeInfo_Ptr <> 0 Then Marshal.FreeHGlobal(Me.VSTTimeInfo_Ptr)
                Dim TimeInfo As VstTimeInfo
                Me.VSTTimeInfo_Ptr = Marshal.AllocHGlobal(Marshal.SizeOf(TimeInfo))
                With TimeInfo
                    .samplePos = CurSamplePosition
                    .sampleRate = Me.wSampleRate
                    ' The reply's flags start as the requested ones. Bits 2048, 4096, 8192, 16384
                    ' and 32768 are cleared even when requested, while bits 256, 512 and 1024
                    ' cause nanoSeconds, ppqPos and tempo to be filled. A request of 2560 (512 +
                    ' 2048) gets flags 512 and a ppqPos from MidiClock.
                    .flags = value
                    If (value And 2048) <> 0 Then
                        .flags = .flags And Not 2048
                    End If
                    If (value And 32768) <> 0 Then
                        .flags = .flags And Not 32768
                    End If
                    If (value And 4096) <> 0 Then
                        .flags = .flags And Not 4096
                    End If
                    If (value And 256) <> 0 Then
                        ' Ticks are 100-ns units, so multiplying by 100 gives nanoseconds.
                        .nanoSeconds = DateTime.Now.Ticks * 100.0
                    End If
                    If (value And 512) <> 0 Then
                        ' Beat position and tempo are both taken from MidiClock at the current
                        ' block's start sample, with MidiClock_PrevTempoMap passed along each
                        ' time.
                        .ppqPos = Me.MidiClock.GetBeatN_From_Sample(Me.CurSamplePosition, Me.MidiClock_PrevTempoMap)
                    End If
                    If (value And 16384) <> 0 Then
                        .flags = .flags And Not 16384
                    End If
                    If (value And 1024) <> 0 Then
                        .tempo = Me.MidiClock.GetTempo_At_SampleN(Me.CurSamplePosition, Me.MidiClock_PrevTempoMap)
                    End If
                    If (value And 8192) <> 0 Then
                        .flags = .flags And Not 8192
                    End If
                    Marshal.StructureToPtr(TimeInfo, Me.VSTTimeInfo_Ptr, True)
                End With
                Return Me.VSTTimeInfo_Ptr
        End Select
        Return IntPtr.Zero
    End Function
    ''' <summary>
    ''' Loads the library only while ModuleHandle is unset, so later calls reuse the first DLL
    ''' whatever path they pass. Returns Nothing when the library cannot be loaded or the export is
    ''' missing; otherwise returns a delegate of the requested type bound to the export.
    ''' </summary>
    Private Function ApiInvoke( _
        ByVal LibFilePath As String, _
        ByVal MethodName As String, _
        ByVal DelegateFunctionType As Type) As [Delegate]

        If Me.ModuleHandle = Nothing Then
            ModuleHandle = LoadLibrary(LibFilePath)
        End If

        If Not Me.ModuleHandle = Nothing Then
            Dim funcAddress As IntPtr = GetProcAddress(Me.ModuleHandle, MethodName)
            If funcAddress.ToInt64 <> 0 Then
                Dim Result As [Delegate]
                Result = Marshal.GetDelegateForFunctionPointer(funcAddress, DelegateFunctionType)
                Return Result
            End If
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' A temporary release only clears initialized, so RequestData_Internal answers StartNotCalled
    ''' until the next Init. A full release tears everything down once, and Freed makes any later
    ''' call return True at once.
    ''' </summary>
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        Me.initialized = False
        If TemporaryRelease Then Return True
        If Me.Freed Then Return True

        ' The timer is stopped before the editor closes, so no idle call reaches an editor that is
        ' closing.
        Me.EditorTimer.Change(-1, -1)
        If Me.wEditorForm IsNot Nothing Then
            Me.wEditorForm.Close()
            If Me.wEditorForm IsNot Nothing Then Me.wEditorForm.Dispose()
        End If
        ' The plug-in is stopped, suspended and closed while its code is still mapped; FreeLibrary
        ' must come after these calls because the dispatcher lives in the DLL.
        If EffOpen_Called Then
            Me.stopProcess()
            Me.Suspend()
            Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effClose, 0, 0, Nothing, 0.0F)
            EffOpen_Called = False
        End If

        If Not Me.ModuleHandle = Nothing Then
            FreeLibrary(Me.ModuleHandle)
            Me.ModuleHandle = Nothing
        End If

        If Me.VSTTimeInfo_Ptr <> 0 Then Marshal.FreeHGlobal(Me.VSTTimeInfo_Ptr)
        ' Failures to delete the temporary program file are ignored so that teardown can continue.
        If Me.TmpFilePath <> "" Then
            If IO.File.Exists(Me.TmpFilePath) Then
                Try
                    IO.File.Delete(Me.TmpFilePath)
                Catch ex As Exception

                End Try
            End If
        End If

        Me.ClearVSTEventPtrs()
        Me.EditorTimer.Dispose()
        Me.EditorTimer = Nothing
        ' Clearing Dispatcher makes Init, Start, Stop, ShowEditor, EditorIdle and
        ' RequestData_Internal do nothing from here on.
        Me.Dispatcher = Nothing
        Me.Freed = True
        Return True
    End Function

    ''' <summary>
    ''' Collects this block's MIDI events, packs them into native VstMidiEvent structures behind a
    ''' VstEvents header and sends them with effProcessEvents. Instrument mode gathers events from
    ''' every channel in MidiInputs; otherwise only SingleMidiInput is asked, and any result other
    ''' than Valid skips the block. Plug-ins that do not report receiveVstMidiEvent are never sent
    ''' events.
    ''' </summary>
    Public Overridable Sub ProcessMidiEvents(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer, ByVal VSTInstrumentMode As Boolean)
        If Me.Info.CanDO_receiveVstMidiEvent = False Then Exit Sub
        Dim MidiEvents As New List(Of RawMidiEvent)
        If VSTInstrumentMode Then
            For Each Ch In Me.MidiInputs
                Ch.RequestData(SampleNumber, RequestedSamples)
                MidiEvents.AddRange(Ch.RawEvents)
            Next
        Else
            If Me.SingleMidiInput.RequestData(SampleNumber, RequestedSamples) <> MidiDataFlow_ParentClass.RequestDataResult.Valid Then _
                Exit Sub
            MidiEvents.AddRange(Me.SingleMidiInput.RawEvents)
        End If

        ' Events from several channels are merged and ordered by RawMidiEvent's own comparison
        ' before their offsets are written.
        MidiEvents.Sort()
        Dim RawEventCount As Integer = MidiEvents.Count
        ' Only the current set's header is freed; the other set, sent by the previous call that
        ' had events, stays allocated in case the plug-in still refers to it.
        Dim CurrentBuffer As Integer = Me.VSTEventArrayCurBuffer
        If Me.VSTEventsPtr(CurrentBuffer) <> 0 Then
            Marshal.FreeHGlobal(Me.VSTEventsPtr(CurrentBuffer))
            Me.VSTEventsPtr(CurrentBuffer) = Nothing
        End If
        If RawEventCount > 0 Then
            Dim OutputCount As Integer = MidiEvents.Count - 1
            Dim VSTEvents(OutputCount) As VstMidiEvent
            Dim EventPtrs(OutputCount) As IntPtr
            ' Capacity grows with 100 events of headroom and never shrinks. A first call with 5
            ' events sets it to 105, so the current set allocates 105 × 32 + 100 = 3460 bytes; the
            ' other set grows to the same capacity the next time it is used.
            If RawEventCount > VSTGlobalArraySize Then VSTGlobalArraySize = RawEventCount + 100
            If VSTEventArraySize(CurrentBuffer) < VSTGlobalArraySize Then
                If Me.VSTEventArray(CurrentBuffer) <> 0 Then Marshal.FreeHGlobal(Me.VSTEventArray(CurrentBuffer))
                Me.VSTEventArray(CurrentBuffer) = Marshal.AllocHGlobal((Me.VSTGlobalArraySize * VstMidiEvent_Size) + 100)
                Me.VSTEventArraySize(CurrentBuffer) = Me.VSTGlobalArraySize
            End If

            For c = 0 To OutputCount
                VSTEvents(c).Init()
                With MidiEvents(c)
                    VSTEvents(c).midiDataByte1 = CByte(.RawData(0))
                    VSTEvents(c).midiDataByte2 = CByte(.RawData(1))
                    VSTEvents(c).midiDataByte3 = CByte(.RawData(2))
                    VSTEvents(c).midiDataByte4 = 0
                    ' deltaFrames is the event's offset inside the block, taken from
                    ' RelativeSamplePos. Only the first three MIDI bytes are copied, and the
                    ' fourth is zero.
                    VSTEvents(c).deltaFrames = .RelativeSamplePos
                End With

                ' Events sit back to back in VSTEventArray at 32-byte steps, and EventPtrs holds
                ' each event's address.
                EventPtrs(c) = New IntPtr(Me.VSTEventArray(CurrentBuffer).ToInt64 + (VstMidiEvent_Size * c))
                Marshal.StructureToPtr(VSTEvents(c), EventPtrs(c), True)
            Next
            ' The header is an Int32 count, then a pointer-sized reserved field, then the pointer
            ' list, which starts two pointer widths in: offset 8 in a 32-bit process and 16 in a
            ' 64-bit one. Three events in a 64-bit process need 3 × 8 + 16 = 40 bytes.
            Me.VSTEventsPtr(CurrentBuffer) = Marshal.AllocHGlobal((EventPtrs.Count * IntPtr.Size) + 16)
            Marshal.WriteInt32(Me.VSTEventsPtr(CurrentBuffer), 0, EventPtrs.Count)
            If IntPtr.Size = 4 Then
                Marshal.WriteInt32(Me.VSTEventsPtr(CurrentBuffer), 4, 0)
            Else
                Marshal.WriteInt64(Me.VSTEventsPtr(CurrentBuffer), 8, 0)
            End If
            Dim DestPtr = New IntPtr(Me.VSTEventsPtr(CurrentBuffer).ToInt64 + IntPtr.Size + IntPtr.Size)
            Marshal.Copy(EventPtrs, 0, DestPtr, EventPtrs.Count)
            Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effProcessEvents, 0, 0, Me.VSTEventsPtr(CurrentBuffer), 0.0F)
            ' Not 0 And 1 is 1 and Not 1 And 1 is 0, so the active set alternates only after a
            ' call that sent events.
            Me.VSTEventArrayCurBuffer = Not Me.VSTEventArrayCurBuffer And 1
        Else
            ' With no events, a zeroed 32-byte header (count 0) is still sent in the current set,
            ' and the next call frees it.
            Me.VSTEventsPtr(CurrentBuffer) = Marshal.AllocHGlobal(VstMidiEvent_Size)
            Marshal.WriteInt64(Me.VSTEventsPtr(CurrentBuffer), 0, 0)
            Marshal.WriteInt64(Me.VSTEventsPtr(CurrentBuffer), 8, 0)
            Marshal.WriteInt64(Me.VSTEventsPtr(CurrentBuffer), 16, 0)
            Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effProcessEvents, 0, 0, Me.VSTEventsPtr(CurrentBuffer), 0.0F)
        End If
    End Sub
    ''' <summary>
    ''' Frees both sets' headers and event arrays and resets their capacities to zero; Free calls it
    ''' during teardown.
    ''' </summary>
    Private Sub ClearVSTEventPtrs()
        For c = 0 To 1
            If Me.VSTEventsPtr(c) <> 0 Then
                Marshal.FreeHGlobal(Me.VSTEventsPtr(c))
                Me.VSTEventsPtr(c) = Nothing
            End If
            If Me.VSTEventArray(c) <> 0 Then
                Marshal.FreeHGlobal(Me.VSTEventArray(c))
                Me.VSTEventArray(c) = Nothing
            End If
            Me.VSTEventArraySize(c) = 0
        Next
    End Sub
    ''' <summary>
    ''' Byte size of one native VstMidiEvent, also used as the stride between events in
    ''' VSTEventArray.
    ''' </summary>
    Private Const VstMidiEvent_Size As Integer = 32
    ''' <summary>
    ''' Capabilities read once by LoadVstInfo; chunk mode, parameter count, channel counts and MIDI
    ''' support from here steer later code.
    ''' </summary>
    <System.ComponentModel.Browsable(True)> Public Info As New VST_INFO_Class


    ''' <summary>
    ''' Plain holder of facts about the plug-in; its public fields are exactly what
    ''' GetSerializedText writes.
    ''' </summary>
    Public Class VST_INFO_Class
        Public effectName As String
        Public effectVersion As Integer
        Public effectWrittenForVstVersion As Integer
        Public productName As String
        Public vendorName As String
        Public initialDelay As Integer
        Public HasEditor As Boolean
        Public editorWidth As Integer
        Public editorHeight As Integer
        Public numPrograms As Integer
        Public numParams As Integer
        Public numInputs As Integer
        Public numOutputs As Integer
        Public midiInputChannels As Integer
        Public isInstrument As Boolean
        Public useGMSet As Boolean
        Public usesProgramChunks As Boolean
        Public dllPath As String
        Public HasTail As Boolean
        Public CanReplacingProcess As Boolean
        Public CanDO_receiveVstEvents As Boolean
        Public CanDO_receiveVstMidiEvent As Boolean
        Public CanDO_midiProgramNames As Boolean
        ''' <summary>
        ''' Serializes every public field to XML text with XmlSerializer writing into a
        ''' StringWriter.
        ''' </summary>
        Public Function GetSerializedText() As String
            Dim xmlserializer As New Xml.Serialization.XmlSerializer(Me.GetType)
            Dim txtwriter As New IO.StringWriter()
            xmlserializer.Serialize(txtwriter, Me)
            Return txtwriter.ToString
        End Function
    End Class
    ''' <summary>
    ''' Handle of the loaded DLL, set by ApiInvoke and released in Free.
    ''' </summary>
    Private ModuleHandle As IntPtr

    ''' <summary>
    ''' GetTempFileName creates an empty temporary file when each instance is constructed;
    ''' LoadVSTinternal writes the initial program there and Free deletes it.
    ''' </summary>
    Public TmpFilePath As String = IO.Path.GetTempFileName
    Public PresetsPath As String = ""
    ''' <summary>
    ''' Describes the output as two-channel, separate (planar) 32-bit float data at the given rate.
    ''' The ObjectID assigned here is what audioMasterCurrentId reports, masked to its low 28 bits.
    ''' </summary>
    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        Me.MidiClock = MidiClock
        Me.DataInfo.BitsPerSamples = VstMidiEvent_Size
        Me.DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
        Me.DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
        Me.DataInfo.SampleDataMode = SampleDataMode_Enum.Float
        Me.DataInfo.SampleRate = SampleRate
        Me.TotalChannels = 2
        Me.ObjectID = AE.IDCounter
    End Sub
    Private ChangingProgram As Boolean
#Region "Program and Params management"
    ''' <summary>
    ''' Runs on a thread-pool thread every 100 ms. Editor calls must run on the window's thread, so
    ''' it posts EditorIdle through BeginInvoke. It swallows the InvalidOperationException raised
    ''' when the handle disappears between the check and the call.
    ''' </summary>
    Private Sub EditorTimerPROC()
        Dim Frm As frmVSTHolder = Me.wEditorForm
        If Frm Is Nothing OrElse Not Frm.IsHandleCreated Then Return
        Try
            Frm.BeginInvoke(New MethodInvoker(AddressOf EditorIdle))
        Catch ex As InvalidOperationException
        End Try
    End Sub
    ''' <summary>
    ''' effEditIdle lets the plug-in's editor redraw; the calls stop as soon as the form or the
    ''' dispatcher is gone.
    ''' </summary>
    Private Sub EditorIdle()
        If Me.Dispatcher Is Nothing OrElse Me.wEditorForm Is Nothing Then Return
        Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effEditIdle, 0, 0, Nothing, 0.0!)
        If Me.Call_effIdle Then Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effIdle, 0, 0, Nothing, 0.0!)
    End Sub
    ''' <summary>
    ''' Subtracting the enum values orders by EffectType: Gate (0) sorts before EQ (1), Duck (10)
    ''' sorts last, and equal types compare as 0.
    ''' </summary>
    Public Function CompareTo(ByVal other As VSTFx) As Integer Implements IComparable(Of VSTFx).CompareTo
        Return Me.EffectType - other.EffectType
    End Function
    Public Overridable ReadOnly Property Program_Count As Integer
        Get
            Return Me.Info.numPrograms
        End Get
    End Property
    ''' <summary>
    ''' Passes Index both as the index and as the value of effSetProgram.
    ''' </summary>
    Public Overridable Sub Program_SetProgram(ByVal Index As Integer)
        Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effSetProgram, Index, Index, 0, 0.0!)
    End Sub
    Public Overridable ReadOnly Property Program_CurrentProgramIndex As Integer
        Get
            Return Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effGetProgram, 0, 0, 0, 0.0!)
        End Get
    End Property
    Public Overridable ReadOnly Property Program_TotalParams As Integer
        Get
            Return Me.Info.numParams
        End Get
    End Property
    ''' <summary>
    ''' Default property: fx(3) reads parameter 3 straight from the plug-in's getParameter on every
    ''' access, with no caching.
    ''' </summary>
    Default Public Overridable ReadOnly Property Program_GetParamValue(ByVal Index As Integer) As Single
        Get
            Return Me.GetParameterProc(Me.AEffectPTR, Index)
        End Get
    End Property
    Public Overridable ReadOnly Property Program_GetProgramName(ByVal Index As Integer) As String
        Get
            Dim Str As String
            Me.Dispatcher_ToString(VstConstants.AEffectOpcodes.effGetProgramNameIndexed, Index, 0, Str, 0)
            Return Str
        End Get
    End Property
    Public Overridable ReadOnly Property Program_GetCurrentProgramName() As String
        Get
            Dim Str As String
            Me.Dispatcher_ToString(VstConstants.AEffectOpcodes.effGetProgramName, 0, 0, Str, 0.0F)
            Return Str
        End Get
    End Property
    ''' <summary>
    ''' The delegate signature narrows Param from Double to Single.
    ''' </summary>
    Public Overridable Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)
        Me.SetParameterProc(Me.AEffectPTR, Index, Param)
    End Sub
    Public Overridable ReadOnly Property Program_GetParamName(ByVal Index As Integer) As String
        Get
            Dim Str As String
            Me.Dispatcher_ToString(VstConstants.AEffectOpcodes.effGetParamName, Index, 0, Str, 0.0F)
            Return pvClearString(Str)
        End Get
    End Property
    Public Overridable ReadOnly Property Program_GetParamLabel(ByVal Index As Integer) As String 'Db or Seconds
        Get
            Dim Str As String
            Me.Dispatcher_ToString(VstConstants.AEffectOpcodes.effGetParamLabel, Index, 0, Str, 0.0F)
            Return pvClearString(Str)
        End Get
    End Property
    ''' <summary>
    ''' Removes leading and trailing spaces from names, labels and display text returned by the
    ''' plug-in.
    ''' </summary>
    Private Function pvClearString(ByVal str As String) As String
        Return Trim(str)
    End Function
    Public Overridable ReadOnly Property Program_GetParamDisplay(ByVal Index As Integer) As String 'String that represent param
        Get
            Dim Str As String
            Me.Dispatcher_ToString(VstConstants.AEffectOpcodes.effGetParamDisplay, Index, 0, Str, 0.0F)
            Return pvClearString(Str)
        End Get
    End Property
    ''' <summary>
    ''' When the plug-in answers 1 to effBeginSetProgram, SyncLockOBJ is entered and held until
    ''' Program_EndSetProgram, so the parameter writes in between run under that lock. Both calls
    ''' must be made on the same thread because Monitor ownership belongs to a thread. Any other
    ''' answer leaves the lock untouched.
    ''' </summary>
    Public Overridable Function Program_BeginSetProgram() As Boolean
        If Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effBeginSetProgram, 0, 0, 0, 0) = 1 Then
            Me.ChangingProgram = True
            Monitor.Enter(Me.SyncLockOBJ)
        Else
            Me.ChangingProgram = False
        End If
    End Function
    ''' <summary>
    ''' effEndSetProgram is always sent, but the lock is released only when Program_BeginSetProgram
    ''' took it.
    ''' </summary>
    Public Overridable Sub Program_EndSetProgram()
        Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effEndSetProgram, 0, 0, 0, 0)
        If Me.ChangingProgram Then
            Monitor.Exit(Me.SyncLockOBJ)
            Me.ChangingProgram = False
        End If
    End Sub
    ''' <summary>
    ''' For chunk plug-ins, a 1,000,000-byte block receives a pointer to the plug-in's own chunk,
    ''' and Size bytes are copied from that pointer. For the others, every parameter is read as a
    ''' Single and copied byte for byte. Both layouts end with three spare bytes, which
    ''' Program_LoadFromArray strips again; 10 parameters give 40 data bytes in a 43-byte array.
    ''' </summary>
    Public Overridable Function Program_SaveToArray(ByRef ByteArray() As Byte) As Boolean
        If Me.Info.usesProgramChunks Then
            Dim Size As Integer
            Dim Ptr As IntPtr = Marshal.AllocHGlobal(1000000)
            Dim InitialPtr As Long = Ptr.ToInt64
            ' Index 1 in effGetChunk asks for the current program rather than the whole bank.
            Size = Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effGetChunk, 1, 0, Ptr, 0.0F)
            ReDim ByteArray(Size + 2)
            If Size > 0 Then Marshal.Copy(Marshal.ReadIntPtr(Ptr), ByteArray, 0, Size)
            If Ptr.ToInt64 = InitialPtr Then Marshal.FreeHGlobal(Ptr)
        Else
            Dim AllParams(Me.Info.numParams) As Single
            For c = 0 To Me.Info.numParams - 1
                AllParams(c) = Me.Program_GetParamValue(c)
            Next
            Dim Bytesize = Me.Info.numParams * 4
            ReDim ByteArray(Bytesize + 2)
            System.Buffer.BlockCopy(AllParams, 0, ByteArray, 0, Bytesize)
        End If
        Return True
    End Function
    ''' <summary>
    ''' File layout is the tag text (Chunk01 or Params01), an Int32 count, then raw data. For chunk
    ''' plug-ins the data is the chunk bytes followed by three zero bytes; for the others it is
    ''' numParams + 1 Singles, the last one zero. Opening for Output and closing again creates an
    ''' empty file when none exists.
    ''' </summary>
    Public Overridable Function Program_SaveToFile(ByVal FilePath As String) As Boolean
        If IO.File.Exists(FilePath) = False Then
            Dim FN As Integer = FreeFile()
            FileOpen(FN, FilePath, OpenMode.Output, OpenAccess.Write)
            FileClose(FN)

        End If
        If Me.Info.usesProgramChunks Then
            Dim chunkid As String = "Chunk01"
            Dim F As Integer = FreeFile()
            FileOpen(F, FilePath, OpenMode.Binary, OpenAccess.Write)
            Dim Size As Integer
            Dim Ptr As IntPtr = Marshal.AllocHGlobal(1000000)
            Dim InitialPtr As Long = Ptr.ToInt64
            Size = Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effGetChunk, 1, 0, Ptr, 0.0F)

            ' The tag is written as bare characters, followed by the size as four bytes; the
            ' program loaders read the tag back by length.
            FilePut(F, chunkid, , False)
            FilePut(F, Size)
            If Size > 0 Then
                Dim ByteArray(Size + 2) As Byte
                Marshal.Copy(Marshal.ReadIntPtr(Ptr), ByteArray, 0, Size)
                FilePut(F, ByteArray, , False, False)
            End If
            If Ptr.ToInt64 = InitialPtr Then Marshal.FreeHGlobal(Ptr)
            FileClose(F)
            Return True
        Else
            Dim AllParams(Me.Info.numParams) As Single
            Dim chunkid = "Params01"
            For c = 0 To Me.Info.numParams - 1
                AllParams(c) = Me.Program_GetParamValue(c)
            Next
            Dim F As Integer = FreeFile()
            FileOpen(F, FilePath, OpenMode.Binary, OpenAccess.Write)
            FilePut(F, chunkid, 1, False)
            FilePut(F, Me.Info.numParams)
            FilePut(F, AllParams, , False, False)
            FileClose(F)
            Return True
        End If
    End Function
    ''' <summary>
    ''' Reverses Program_SaveToArray. Chunk mode hands the array, minus its three spare bytes, to
    ''' effSetChunk. Parameter mode copies Count − 2 bytes into a Single array with one spare
    ''' element, so a 43-byte array for 10 parameters fills 41 of the 44 bytes and sets parameters 0
    ''' to 9. Both paths run between Program_BeginSetProgram and Program_EndSetProgram.
    ''' </summary>
    Public Overridable Function Program_LoadFromArray(ByVal ByteArray() As Byte) As Boolean
        If Me.Info.usesProgramChunks Then
            Dim ByteArraySize As Integer = ByteArray.GetUpperBound(0) - 2
            Dim Ptr As IntPtr = Marshal.AllocHGlobal(ByteArraySize)
            Marshal.Copy(ByteArray, 0, Ptr, ByteArraySize)
            Me.Program_BeginSetProgram()
            Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effSetChunk, 1, ByteArraySize, Ptr, 0.0F)
            Me.Program_EndSetProgram()
            Marshal.FreeHGlobal(Ptr)
        Else
            Dim AllParams(Me.Info.numParams) As Single
            System.Buffer.BlockCopy(ByteArray, 0, AllParams, 0, ByteArray.Count - 2)
            Me.Program_BeginSetProgram()
            For c = 0 To Me.Info.numParams - 1
                Me.Program_SetParameter(c, AllParams(c))
            Next
            Me.Program_EndSetProgram()
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns False for a missing file, a wrong tag, an out-of-range chunk size, or a parameter
    ''' count that differs from the plug-in's; only a file that passes these checks reaches the
    ''' plug-in.
    ''' </summary>
    Public Overridable Function Program_LoadFromFile(ByVal FilePath As String) As Boolean
        If IO.File.Exists(FilePath) = False Then
            Return False
        End If
        Dim F As Integer = FreeFile()
        If Me.Info.usesProgramChunks Then
            Dim ChunkID As String = "Chunk01"
            ' CheckChunk starts out as long as the tag because a binary FileGet into a string
            ' reads as many characters as the string already holds.
            Dim CheckChunk As String = ChunkID
            FileOpen(F, FilePath, OpenMode.Binary, OpenAccess.Read)
            FileGet(F, CheckChunk, 1, False)
            If CheckChunk <> ChunkID Then
                FileClose(F)
                Return False
            End If
            Dim Size As Integer
            FileGet(F, Size)
            ' Seek is the 1-based position of the next byte, so LOF − Seek + 1 is the number of
            ' bytes left. For a 1000-byte file, Seek is 12 after the 7-character tag and the
            ' 4-byte size, so at most 989 bytes may follow.
            If Size < 1 OrElse Size > LOF(F) - Seek(F) + 1 Then
                FileClose(F)
                Return False
            End If

            Dim ByteArray(Size + 2) As Byte
            FileGet(F, ByteArray, , False, False)
            Dim Ptr As IntPtr = Marshal.AllocHGlobal(Size)
            Marshal.Copy(ByteArray, 0, Ptr, Size)
            Me.Program_BeginSetProgram()
            Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effSetChunk, 1, Size, Ptr, 0.0F)
            Me.Program_EndSetProgram()

            Marshal.FreeHGlobal(Ptr)
            FileClose(F)
        Else
            Dim ChunkID As String = "Params01"
            Dim CheckChunk As String = ChunkID
            FileOpen(F, FilePath, OpenMode.Binary, OpenAccess.Read)
            FileGet(F, CheckChunk, 1, False)
            If CheckChunk <> ChunkID Then
                FileClose(F)
                Return False
            End If
            Dim numParams As Integer
            FileGet(F, numParams)
            If numParams <> Me.Info.numParams Then
                FileClose(F)
                Return False
            End If

            Dim AllParams(Me.Info.numParams) As Single
            ' Reads numParams + 1 Singles, matching what Program_SaveToFile wrote.
            FileGet(F, AllParams, , False, False)
            Me.Program_BeginSetProgram()

            For c = 0 To Me.Info.numParams - 1
                Me.Program_SetParameter(c, AllParams(c))
            Next
            Me.Program_EndSetProgram()
            FileClose(F)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Negative values explain why no comparison was made; only 0 and 1 are comparison results.
    ''' </summary>
    Public Enum ComparePrograms_Result
        FileDoesNotExists = -3
        ErrorInFile = -2
        ProgramInChunkFormat = -1
        NotEqual = 0
        Equal = 1
    End Enum
    ''' <summary>
    ''' Compares a Params01 file with the live parameters using a relative band. With Tolerance 0.1
    ''' and a current value of 0.5, the stored value must lie between 0.45 and 0.55. A current value
    ''' of 0 accepts only an exact 0. Chunk plug-ins are not compared, and the first parameter
    ''' outside its band returns NotEqual.
    ''' </summary>
    Public Function ComparePrograms(ByVal ParamsFile As String, _
                                    Optional ByVal Tolerance As Double = 0.1) As ComparePrograms_Result
        If Me.Info.usesProgramChunks Then Return VSTFx.ComparePrograms_Result.ProgramInChunkFormat
        If IO.File.Exists(ParamsFile) = False Then Return ComparePrograms_Result.FileDoesNotExists

        Dim F As Integer = FreeFile()
        Dim ChunkID As String = "Params01"
        Dim CheckChunk As String = ChunkID
        Dim T As Double
        FileOpen(F, ParamsFile, OpenMode.Binary, OpenAccess.Read)
        FileGet(F, CheckChunk, 1, False)
        If CheckChunk <> ChunkID Then
            FileClose(F)
            Return VSTFx.ComparePrograms_Result.ErrorInFile
        End If
        Dim numParams As Integer
        FileGet(F, numParams)
        If numParams <> Me.Info.numParams Then
            FileClose(F)
            Return VSTFx.ComparePrograms_Result.ErrorInFile
        End If

        Dim AllParams(Me.Info.numParams) As Single
        FileGet(F, AllParams, , False, False)

        For c = 0 To Me.Info.numParams - 1

            T = Me.Program_GetParamValue(c) * (1 - Tolerance)
            If (AllParams(c) < T) Then
                FileClose(F)
                Return ComparePrograms_Result.NotEqual
            End If
            T = Me.Program_GetParamValue(c) * (1 + Tolerance)
            If (AllParams(c) > T) Then
                FileClose(F)
                Return ComparePrograms_Result.NotEqual
            End If
        Next
        FileClose(F)
        Return ComparePrograms_Result.Equal
    End Function
#End Region


#Region "DataFlow_ParentClass Methods Implementations"
    ''' <summary>
    ''' Produces one block of output into Buffer as planar float channels, each RequestedSamples
    ''' long. Returns StartNotCalled until Init has run and after any Free, False when the input
    ''' does not deliver Valid data, and Valid otherwise.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, _
                                                      ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        If Me.Dispatcher IsNot Nothing And Me.initialized Then
            ' An instrument asked again for the same block returns the output already in Buffer
            ' without running again. Start resets LastRequestedSample to -1, so the first block is
            ' never served from this cache.
            If Me.Info.isInstrument And Me.LastRequestedSample = SampleNumber Then
                'Data already requested
                Return RequestDataResult.Valid
            End If
            Me.CurSamplePosition = SampleNumber
            If Me.wByPass Then
                ' Bypass passes the input on; an instrument has none and outputs EmptyBuffer, which
                ' is never written and so holds zeros.
                If Me.InputObj IsNot Nothing AndAlso Not Me.Info.isInstrument Then
                    If Me.workMode = workMode_Enum.RequestData Then Me.InputObj.RequestData(SampleNumber, RequestedSamples)
                    Array.Copy(Me.InputObj.Buffer, Me.Buffer, Math.Min(RequestedSamples * 2, Math.Min(Me.InputObj.Buffer.Length, Me.Buffer.Length)))
                Else
                    Array.Copy(Me.EmptyBuffer, Me.Buffer, Me.EmptyBuffer.Count)
                End If
                Me.LastRequestedSample = SampleNumber
                Return RequestDataResult.Valid
            End If
            ' Each pointer array has one slot more than the channel count, because VB array bounds
            ' are inclusive.
            Dim AudioInputs(Me.Info.numInputs) As IntPtr
            Dim AudioOutputs(Me.Info.numOutputs) As IntPtr
            ' The MIDI channels routed to this plug-in (an instrument) send their block's events.
            If Me.MidiInputs.Count > 0 Then Me.ProcessMidiEvents(SampleNumber, RequestedSamples, True)
            ' In WorkDirectlyWithBuffers mode InputObj is not asked for data here; its Buffer is
            ' used as it stands.
            If (Me.workMode = workMode_Enum.WorkDirectlyWithBuffers) OrElse _
               (Me.InputObj.RequestData(SampleNumber, RequestedSamples) = RequestDataResult.Valid) Then
                Dim iHandle As System.Runtime.InteropServices.GCHandle
                Dim SideChainHandle As System.Runtime.InteropServices.GCHandle
                Dim OHandle As System.Runtime.InteropServices.GCHandle
                Dim DummyHandle As System.Runtime.InteropServices.GCHandle

                If Me.InputObj IsNot Nothing Then
                    iHandle = System.Runtime.InteropServices.GCHandle.Alloc(Me.InputObj.Buffer, GCHandleType.Pinned)
                    ' The left input starts at element 0 and the right at RequestedSamples,
                    ' matching the planar layout; the handle pins the array so the plug-in can
                    ' read it during the call.
                    AudioInputs(0) = Marshal.UnsafeAddrOfPinnedArrayElement(Me.InputObj.Buffer, 0)
                    AudioInputs(1) = Marshal.UnsafeAddrOfPinnedArrayElement(Me.InputObj.Buffer, RequestedSamples)
                Else
                    If Not Info.isInstrument Then _
                        Throw New Exception("VSTFx::RequestData" & vbNewLine & _
                                            "Input is empty" & vbNewLine & _
                                            Info.effectName)
                End If

                ' The side chain is requested for the same block and reaches the plug-in as inputs
                ' 2 and 3.
                If Me.SideChainInput IsNot Nothing Then
                    Me.SideChainInput.RequestData(SampleNumber, RequestedSamples)
                    SideChainHandle = System.Runtime.InteropServices.GCHandle.Alloc(Me.SideChainInput.Buffer, GCHandleType.Pinned)
                    AudioInputs(2) = Marshal.UnsafeAddrOfPinnedArrayElement(Me.SideChainInput.Buffer, 0)
                    AudioInputs(3) = Marshal.UnsafeAddrOfPinnedArrayElement(Me.SideChainInput.Buffer, RequestedSamples)
                End If

                ' For plug-ins with more than two inputs, every slot still empty is pointed at the
                ' zeroed EmptyBuffer, so no such slot is passed as a null pointer.
                If Me.Info.numInputs > 2 Then
                    DummyHandle = System.Runtime.InteropServices.GCHandle.Alloc(Me.EmptyBuffer, GCHandleType.Pinned)
                    For c = 0 To Me.Info.numInputs
                        If AudioInputs(c).ToInt64 = 0 Then AudioInputs(c) = Marshal.UnsafeAddrOfPinnedArrayElement(Me.EmptyBuffer, 0)
                    Next
                End If

                OHandle = System.Runtime.InteropServices.GCHandle.Alloc(Me.Buffer, GCHandleType.Pinned)
                ' Output channel c starts at RequestedSamples × c; with 256 samples and two
                ' outputs, left uses elements 0–255 and right uses 256–511.
                For c = 0 To Me.Info.numOutputs - 1
                    AudioOutputs(c) = Marshal.UnsafeAddrOfPinnedArrayElement(Me.Buffer, RequestedSamples * c)
                Next

                If Me.callProcessReplace Then
                    Me.processReplacing(Me.AEffectPTR, AudioInputs, AudioOutputs, RequestedSamples)
                Else
                    ' The accumulating call adds to what the outputs hold, which is the last block.
                    Array.Clear(Me.Buffer, 0, Me.Buffer.Length)
                    Me.processAccumulate(Me.AEffectPTR, AudioInputs, AudioOutputs, RequestedSamples)
                End If
                ' The pins are released right after the call so the garbage collector can move the
                ' buffers again.
                If iHandle.IsAllocated Then iHandle.Free()
                If Me.Info.numInputs > 2 Then DummyHandle.Free()
                OHandle.Free()
                If SideChainHandle.IsAllocated Then SideChainHandle.Free()
                ' Only the first sample is checked; if it is infinite or NaN, the buffer is
                ' cleared so the bad values do not travel downstream.
                If Single.IsInfinity(Me.Buffer(0)) OrElse _
                   Single.IsNaN(Me.Buffer(0)) Then
                    Array.Clear(Me.Buffer, 0, Me.Buffer.GetUpperBound(0))
                    If Not Me.dbg_InvalidValueWarningDisplayed Then
                        Me.dbg_InvalidValueWarningDisplayed = True
                    End If
                End If
                ' A mono plug-in's single channel is copied into the second channel, which starts
                ' at wBufferSize, so downstream code always gets two channels.
                If Me.Info.numOutputs = 1 Then Array.Copy(Me.Buffer, 0, Me.Buffer, Me.wBufferSize, RequestedSamples)
                Me.LastRequestedSample = SampleNumber
                Return RequestDataResult.Valid
            End If
        Else
            Return RequestDataResult.StartNotCalled
        End If
        Return RequestDataResult.False
    End Function
    ''' <summary>
    ''' Prepares the plug-in for a run. It stores rate and block size, chains Init into the inputs
    ''' in RequestData mode, allocates Buffer and EmptyBuffer, and opens the plug-in once. It then
    ''' sets sample rate and block size while the plug-in is stopped and suspended. Start must
    ''' follow before audio flows. Throws when workMode is None and when an instrument is used in
    ''' RequestData mode.
    ''' </summary>
    Public Overrides Function Init(ByVal StartSampleN As Long, _
                                   ByVal BufferSize_Samples As Integer, _
                                   ByVal EngineSampleRate As Integer, _
                                   ByVal InitNextChildObj As Boolean) As Boolean
        If Me.Dispatcher IsNot Nothing Then
            Me.CurSamplePosition = StartSampleN
            Me.wSampleRate = EngineSampleRate
            Me.wBufferSize = BufferSize_Samples
            Dim channelsize As Integer
            If Me.workMode = workMode_Enum.None Then
                Throw New Exception("VSTFX::Init" & vbNewLine & _
                                    "Work mode note set")
            End If
            If Me.workMode = workMode_Enum.RequestData Then
                If InitNextChildObj Then
                    If Not Me.InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, True) Then
                        Me.ErrorString = "Error starting InputObj"
                        Return False
                    End If
                End If
                If Me.SideChainInput IsNot Nothing Then
                    If Not Me.SideChainInput.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, True) Then
                        Me.ErrorString = "Error starting SideChainInput"
                        Return False
                    End If
                End If
                If Me.Info.isInstrument Then _
                    Throw New Exception("VSTFX::Init" & vbNewLine & _
                                        "Work mode (RequestData) used with VST Instrument" & vbNewLine & _
                                        Me.Info.effectName)
            End If

            ' Buffer holds all output channels end to end and never fewer than two. 512 samples
            ' with one output give 1024, and ReDim's inclusive bound adds one more element.
            channelsize = BufferSize_Samples * Me.Info.numOutputs
            If Me.Info.numOutputs < 2 Then channelsize = BufferSize_Samples * 2
            ReDim Me.Buffer(channelsize)
            ReDim Me.EmptyBuffer(channelsize)
            Me.EffOpen()
            Me.stopProcess()
            Me.Suspend()
            Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effSetSampleRate, 0, EngineSampleRate, Nothing, 0.0F)
            Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effSetBlockSize, 0, BufferSize_Samples, Nothing, 0.0F)
            ' AEffect is read again because initialDelay can change once rate and block size are
            ' known.
            Me.AEffect = Marshal.PtrToStructure(Me.AEffectPTR, GetType(VstConstants.AEffect))
            Me.Info.initialDelay = Me.AEffect.initialDelay
            Me.initialized = True
            ' Plug-ins written for a version below 2400 get processReplacing only when their flags
            ' advertise it; newer ones keep the current setting.
            If Info.effectWrittenForVstVersion < 2400 Then
                Me.callProcessReplace = Info.CanReplacingProcess
            End If
            Return True
        End If
    End Function
    ''' <summary>
    ''' Resumes the plug-in and starts processing. LastRequestedSample is reset first, so the
    ''' instrument cache in RequestData_Internal cannot serve a stale block.
    ''' </summary>
    Public Overrides Function Start() As Boolean
        If Me.Dispatcher IsNot Nothing Then
            Me.LastRequestedSample = -1
            Me.Resume()
            Me.startProcess()
            Me.Started = True
            Return True
        End If
    End Function
    ''' <summary>
    ''' effOpen is sent at most once per load; Free clears the flag after effClose.
    ''' </summary>
    Private Sub EffOpen()
        If Me.EffOpen_Called = False Then
            Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effOpen, 0, 0, Nothing, 0.0F)
            Me.EffOpen_Called = True
        End If

    End Sub
    ''' <summary>
    ''' Stops and suspends in the reverse order of Start; the plug-in stays open, so Init and Start
    ''' can run again.
    ''' </summary>
    Public Overrides Function [Stop]() As Boolean
        If Me.Dispatcher IsNot Nothing Then
            Me.Started = False
            Me.stopProcess()
            Me.Suspend()
            Return True
        End If
    End Function
#End Region

#Region "VST Call extra"
    ''' <summary>
    ''' kernel32 exports that ApiInvoke and Free use to load the plug-in DLL, find its entry point
    ''' and unload it.
    ''' </summary>
    Private Declare Auto Function LoadLibrary Lib "kernel32" ( _
        ByVal LibFilePath As String) _
        As IntPtr

    Private Declare Function GetProcAddress Lib "kernel32" ( _
        ByVal ModuleHandle As IntPtr, _
        ByVal ProcName As String) _
        As IntPtr

    Private Declare Function FreeLibrary Lib "kernel32" ( _
        ByVal ModuleHandle As IntPtr) _
        As Boolean

#End Region


    ''' <summary>
    ''' The editor is created on first access, so reading this property opens the window and sends
    ''' effEditOpen.
    ''' </summary>
    Public ReadOnly Property EditorForm() As Form
        Get
            If Me.wEditorForm Is Nothing Then
                Me.ShowEditor(Nothing, Nothing)
            End If
            Return Me.wEditorForm
        End Get

    End Property
    Public Sub ShowEditor()
        Me.ShowEditor(Nothing, Nothing)
    End Sub
    Private Sub ShowEditorUnmanaged(ByVal Owner As System.Windows.Forms.IWin32Window, _
                          ByVal OwnerForm As System.Windows.Forms.Form)
        Throw New Exception("VSTFX::ShowEditorUnmanaged called without init")
    End Sub
    ''' <summary>
    ''' Builds the holder window only while none exists. It is sized to the plug-in's editor
    ''' rectangle plus the tool strip, or filled with a generic UI through CreateGUI when the
    ''' plug-in has no editor, and centred on OwnerForm when one is given. An existing window is
    ''' only shown and brought to front. For a new window, effEditOpen is sent after Show with the
    ''' container's handle as parent, and the 100 ms idle timer starts.
    ''' </summary>
    Public Overridable Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, _
                          ByVal OwnerForm As System.Windows.Forms.Form)
        If Me.Dispatcher Is Nothing Then Return
        Dim NewWindow As Boolean = False
        If Me.wEditorForm Is Nothing Then
            Me.wEditorForm = New frmVSTHolder()
            Me.wEditorForm.VST = Me
            Me.wEditorForm.FormBorderStyle = FormBorderStyle.FixedSingle
            Me.wEditorForm.MaximizeBox = False
            If Me.Info.HasEditor Then
                Me.wEditorForm.ClientSize = New System.Drawing.Size(Me.Info.editorWidth, Me.Info.editorHeight + Me.wEditorForm.ToolStrip1.Height)
            Else
                Me.wEditorForm.CreateGUI(Me)
            End If
            Me.wEditorForm.Text = Me.DisplayName
            If OwnerForm IsNot Nothing Then
                ' Centring uses the forms' outer sizes: a 600-wide owner at Left 100 and a
                ' 200-wide editor put the editor at Left 300.
                Me.wEditorForm.Left = OwnerForm.Left + (OwnerForm.Width / 2) - (Me.wEditorForm.Width / 2)
                Me.wEditorForm.Top = OwnerForm.Top + (OwnerForm.Height / 2) - (Me.wEditorForm.Height / 2)
            End If
            If Me.Bypass Then
                Me.wEditorForm.btnBypass.Checked = True
            End If
            NewWindow = True
        End If
        If Not Me.wEditorForm.Visible Then
            If Owner IsNot Nothing Then
                Me.wEditorForm.Show(Owner)
            Else
                Me.wEditorForm.Show()
            End If
        End If
        Me.wEditorForm.BringToFront()
        If NewWindow Then
            Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effEditOpen, 0, 0, Me.wEditorForm.CtrlContainer1.Handle, 0.0F)
            Me.EditorTimer.Change(100, 100)
            Return
        End If
    End Sub
    Private Sub wEditorForm_FormClosed(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles wEditorForm.FormClosed
        ' Dropping the reference makes the next ShowEditor build a new window and keeps EditorIdle
        ' away from the closed one.
        Me.wEditorForm = Nothing
    End Sub
    Private Sub wEditorForm_FormClosing(ByVal sender As System.Object, _
                                        ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles wEditorForm.FormClosing
        ' Internal effects skip this. For the rest, the handler stops the idle timer and sends
        ' effEditClose while the window still exists. It then pumps messages so the plug-in can
        ' finish tearing down its child window.
        If Me.InternalEffect Then
            Exit Sub
        End If
        Me.EditorTimer.Change(-1, 100)
        Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effEditClose, 0, 0, Nothing, 0.0F)
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Sends the same editor-close sequence as the FormClosing handler, without closing the form.
    ''' </summary>
    Public Sub dbg_TestMsg_effEditClose()
        If Me.InternalEffect Then Exit Sub
        Me.EditorTimer.Change(-1, 100)
        Me.Dispatcher(Me.AEffectPTR, VstConstants.AEffectOpcodes.effEditClose, 0, 0, Nothing, 0.0F)
        Application.DoEvents()
    End Sub
End Class
