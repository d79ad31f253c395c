Imports System.Runtime.InteropServices

''' <summary>
''' The parts of the VST 2 plug-in binary interface that VSTFx uses: the plug-in's AEffect record,
''' the time record the host hands out, and the numbers of the calls between host and plug-in, as the
''' interface publishes them.
''' </summary>
Public Module VstConstants
    ''' <summary>"VstP", the first field of every AEffect.</summary>
    Public Const kVstMagic As Integer = &H56737450

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure AEffect
        Public magic As Integer
        Public dispatcher As IntPtr
        Public process As IntPtr
        Public setParameter As IntPtr
        Public getParameter As IntPtr
        Public numPrograms As Integer
        Public numParams As Integer
        Public numInputs As Integer
        Public numOutputs As Integer
        Public flags As Integer
        Public resvd1 As IntPtr
        Public resvd2 As IntPtr
        Public initialDelay As Integer
        Public realQualities As Integer
        Public offQualities As Integer
        Public ioRatio As Single
        Public [object] As IntPtr
        Public user As IntPtr
        Public uniqueID As Integer
        Public version As Integer
        Public processReplacing As IntPtr
        Public processDoubleReplacing As IntPtr
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=56)> Public future() As Byte
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure VstTimeInfo
        Public samplePos As Double
        Public sampleRate As Double
        Public nanoSeconds As Double
        Public ppqPos As Double
        Public tempo As Double
        Public barStartPos As Double
        Public cycleStartPos As Double
        Public cycleEndPos As Double
        Public timeSigNumerator As Integer
        Public timeSigDenominator As Integer
        Public smpteOffset As Integer
        Public smpteFrameRate As Integer
        Public samplesToNextClock As Integer
        Public flags As Integer
    End Structure

    ''' <summary>Calls from the host to the plug-in (its dispatcher).</summary>
    Public Enum AEffectOpcodes As Integer
        effOpen = 0
        effClose = 1
        effSetProgram = 2
        effGetProgram = 3
        effGetProgramName = 5
        effGetParamLabel = 6
        effGetParamDisplay = 7
        effGetParamName = 8
        effSetSampleRate = 10
        effSetBlockSize = 11
        effMainsChanged = 12
        effEditGetRect = 13
        effEditOpen = 14
        effEditClose = 15
        effEditIdle = 19
        effGetChunk = 23
        effSetChunk = 24
        effProcessEvents = 25
        effGetProgramNameIndexed = 29
        effGetEffectName = 45
        effGetVendorString = 47
        effGetProductString = 48
        effCanDo = 51
        effGetTailSize = 52
        effIdle = 53
        effGetVstVersion = 58
        effBeginSetProgram = 67
        effEndSetProgram = 68
        effStartProcess = 71
        effStopProcess = 72
        effGetNumMidiInputChannels = 78
    End Enum

    ''' <summary>Calls from the plug-in to the host (the callback it gets at load).</summary>
    Public Enum AudioMasterOpcodes As Integer
        audioMasterAutomate = 0
        audioMasterVersion = 1
        audioMasterCurrentId = 2
        audioMasterIdle = 3
        audioMasterWantMidi = 6
        audioMasterGetTime = 7
        audioMasterNeedIdle = 14
        ''' <summary>The plug-in asks whether the host replaces its output buffers (1) or adds to them.</summary>
        audioMasterCanReplacing = 22
        audioMasterCanDo = 37
    End Enum

    <Flags()> _
    Public Enum EffectFlags As Integer
        effFlagsHasEditor = 1
        effFlagsCanReplacing = 16
        effFlagsProgramChunks = 32
        effFlagsIsSynth = 256
    End Enum

    Public Enum VstEventTypes As Integer
        kVstMidiType = 1
    End Enum
End Module
