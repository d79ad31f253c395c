' Provides a stereo delay with feedback, built on two circular buffers whose length is a power of
' two, so positions wrap with a bitwise And against IndexMask. Callers set delay times, mixes and
' feedback through properties, then call Init or set SampleRate; UpdateParamsToEffectFormat then
' turns milliseconds into sample offsets and sizes the buffers. Start clears the feedback and LFO
' state before processing. ProcessDataReplace works in place on a planar block and can modulate
' the read position with a sine-based LFO, and ProcessData mixes into a separate output block.
' DelayOBJ_TriangleLFO replaces the sine with the TriangleLFO shape.
Namespace FxUtil
Public Class DelayObj

    ''' <summary>
    ''' Each buffer starts with one element so that GetUpperBound works before the first size
    ''' calculation.
    ''' </summary>
    Protected DelayBufferL() As Single = New Single() {0}
    Protected DelayBufferR() As Single = New Single() {0}

    ''' <summary>
    ''' Delay lengths in samples, derived from the millisecond values.
    ''' </summary>
    Protected DelayAddPosition_L As Integer
    Protected DelayAddPosition_R As Integer

    ''' <summary>
    ''' Delayed sample times the feedback factor, carried from one sample to the next and across
    ''' blocks, and added to the next input written.
    ''' </summary>
    Protected FeedbackSample_L As Single
    Protected FeedbackSample_R As Single

    Protected wFeedbackFactor_L As Double
    Protected wFeedbackFactor_R As Double

    ''' <summary>
    ''' Write position. It moves downward each sample, so the sample written D steps ago sits at
    ''' DelayBufferWriteI + D.
    ''' </summary>
    Protected DelayBufferWriteI As Integer

    ''' <summary>
    ''' Buffer length minus one. Because lengths are powers of two, And-ing with it wraps any index,
    ''' including -1, which becomes the last slot.
    ''' </summary>
    Protected IndexMask As Integer

    Protected wSampleRate As Integer = 44100

    Protected wDelayMS_L As Double
    Protected wDelayMS_R As Double

    Protected wDryMix_L As Double
    Protected wDryMix_R As Double

    ''' <summary>
    ''' Sample count that drives the LFO phase; Start resets it.
    ''' </summary>
    Protected LFOSampleCounter As Integer

    Private LFOSample_MulFactor As Double
    Private wLFO_Frec As Double = 0.1
    ''' <summary>
    ''' Storing a new frequency also recomputes the sine step and the triangle period for the
    ''' current wSampleRate.
    ''' </summary>
    Public Property LFO_Frec As Double
        Get
            Return wLFO_Frec
        End Get
        Set(value As Double)
            wLFO_Frec = value
            ' At 0.1 Hz and 44100 Hz this is 441000 samples per cycle, so the multiplier is 2π /
            ' 441000 radians per sample; the Abs(Sin) used later repeats twice per cycle.
            Dim SamplesPerRotation As Double = wSampleRate / value
            LFOSample_MulFactor = 360 / SamplesPerRotation * Math.PI / 180
            TriangleLFO.SetPeriodInHz(value, wSampleRate)
        End Set
    End Property
    Protected TriangleLFO As New TriangleLFO
    Public UseLFO As Boolean = False

    ''' <summary>
    ''' Fraction of the base delay added at the LFO peak: 0.1 on an 882-sample delay reaches back up
    ''' to about 88 more samples.
    ''' </summary>
    Public LFO_DelayPercentage As Double = 0.1
    ''' <summary>
    ''' Final multiplier on every output sample, wet and dry together.
    ''' </summary>
    Public GlobalVolume As Double = 1

    '----------------
    Public Property SampleRate As Integer
        Get
            Return wSampleRate
        End Get
        Set(value As Integer)
            ' Changing the rate recomputes the offsets and buffer size and restarts the write
            ' position.
            wSampleRate = value
            UpdateParamsToEffectFormat(True)
        End Set
    End Property

    ''' <summary>
    ''' Setting a delay time only stores it. The sample offset follows at the next
    ''' UpdateParamsToEffectFormat, which Init and the SampleRate setter run.
    ''' </summary>
    Public Property DelayMS_L() As Double
        Get
            Return wDelayMS_L
        End Get
        Set(ByVal value As Double)
            wDelayMS_L = value
        End Set
    End Property

    Public Property DelayMS_R() As Double
        Get
            Return wDelayMS_R
        End Get
        Set(ByVal value As Double)
            wDelayMS_R = value
        End Set
    End Property

    Public Property DryMix_L() As Double
        Get
            Return wDryMix_L
        End Get
        Set(ByVal value As Double)
            wDryMix_L = value
        End Set
    End Property

    Public Property DryMix_R() As Double
        Get
            Return wDryMix_R
        End Get
        Set(ByVal value As Double)
            wDryMix_R = value
        End Set
    End Property

    ''' <summary>
    ''' Factor applied to each delayed sample before it is added back into the buffer; negative
    ''' values invert the echo.
    ''' </summary>
    Public Property FeedbackFactor_L() As Double
        Get
            Return wFeedbackFactor_L
        End Get
        Set(ByVal value As Double)
            wFeedbackFactor_L = value
        End Set
    End Property

    Public Property FeedbackFactor_R() As Double
        Get
            Return wFeedbackFactor_R
        End Get
        Set(ByVal value As Double)
            wFeedbackFactor_R = value
        End Set
    End Property


    '-----------------

    Sub New()  'Stereo default version
        ' The defaults are inverted feedback at half level, half dry signal, and slightly
        ' different left and right times (20 and 22 ms), which spreads the channels.
        FeedbackFactor_L = -0.5
        FeedbackFactor_R = -0.5
        DryMix_L = 0.5
        DryMix_R = 0.5
        DelayMS_L = 20
        DelayMS_R = 22
    End Sub

    Public Sub UpdateParamsToEffectFormat(ByVal ResetReadIndexes As Boolean)
        ' Milliseconds to samples: 20 ms at 44100 Hz gives 882, and 22 ms gives 970.2, stored as
        ' 970.
        DelayAddPosition_L = wDelayMS_L * wSampleRate / 1000
        DelayAddPosition_R = wDelayMS_R * wSampleRate / 1000

        Dim HighestDelayNum As Integer = IIf(DelayAddPosition_L > DelayAddPosition_R, DelayAddPosition_L, DelayAddPosition_R)

        ' Log2(970) + 1 is about 10.92, which rounds to 11 when assigned to Integer.
        Dim IndexMaskS As Integer = Math.Log(HighestDelayNum, 2) + 1 

        ' 2^11 - 1 = 2047 is a mask of all one bits, so the buffers get 2048 slots, leaving room
        ' above the longest delay.
        IndexMaskS = Math.Pow(2, IndexMaskS) - 1 

        ' The buffers are reallocated only when the size changes, which also forces the write
        ' index back to 0. Otherwise the existing buffers are cleared, so old audio is not
        ' replayed.
        If IndexMaskS <> DelayBufferL.GetUpperBound(0) Then
            ReDim DelayBufferL(IndexMaskS)
            ReDim DelayBufferR(IndexMaskS)
            IndexMask = IndexMaskS
            ResetReadIndexes = True
        Else
            Array.Clear(DelayBufferL, 0, DelayBufferL.Count)
            Array.Clear(DelayBufferR, 0, DelayBufferL.Count)
        End If

        If ResetReadIndexes = True Then
            DelayBufferWriteI = 0
        End If

    End Sub

    'ProcessDataReplace
    Public Overridable Function ProcessDataReplace(ByRef Buffer() As Single, ByVal RequestedSamples As Integer) As Boolean
        Dim LastSample As Integer = RequestedSamples - 1

        Dim ReadI_L As Integer, ReadI_R As Integer
        ' Read positions sit DelayAddPosition samples behind the write position in time. Because
        ' writing runs downward, that is the higher index, wrapped with the mask.
        ReadI_L = DelayBufferWriteI + DelayAddPosition_L And IndexMask
        ReadI_R = DelayBufferWriteI + DelayAddPosition_R And IndexMask

        If UseLFO = True Then
            Dim ReadI As Integer
            Dim CurI_R As Integer

            Dim CurSample_LFO As Double
            Dim ReadI_LFO_L As Integer
            Dim ReadI_LFO_R As Integer

            For ReadI = 0 To LastSample
                CurI_R = ReadI + RequestedSamples

                ' Each input sample is stored together with the fed-back sample, so echoes repeat
                ' and are scaled by the feedback factor on each round.
                DelayBufferL(DelayBufferWriteI) = Buffer(ReadI) + FeedbackSample_L
                DelayBufferR(DelayBufferWriteI) = Buffer(CurI_R) + FeedbackSample_R

                DelayBufferWriteI = DelayBufferWriteI - 1 And IndexMask

                ' Feedback uses the unmodulated read position, so the LFO changes only what is
                ' heard, not what is fed back.
                FeedbackSample_L = DelayBufferL(ReadI_L) * wFeedbackFactor_L
                FeedbackSample_R = DelayBufferR(ReadI_R) * wFeedbackFactor_R


                ' Abs(Sin) keeps the modulation between 0 and 1, so the read position only moves
                ' further into the past.
                CurSample_LFO = Math.Abs(Math.Sin(LFOSampleCounter * LFOSample_MulFactor))



                ' The added offset is converted to Integer on assignment: for example, 882 * 0.1 *
                ' 0.5 = 44.1 adds 44 samples.
                ReadI_LFO_L = ReadI_L + DelayAddPosition_L * LFO_DelayPercentage * CurSample_LFO
                ReadI_LFO_L = ReadI_LFO_L And IndexMask


                ReadI_LFO_R = ReadI_R + DelayAddPosition_R * LFO_DelayPercentage * CurSample_LFO
                ReadI_LFO_R = ReadI_LFO_R And IndexMask

                ' Output replaces the input in place: the delayed sample plus the dry input scaled
                ' by DryMix, all multiplied by GlobalVolume.
                Buffer(ReadI) = (DelayBufferL(ReadI_LFO_L) + Buffer(ReadI) * wDryMix_L) * GlobalVolume
                Buffer(CurI_R) = (DelayBufferR(ReadI_LFO_R) + Buffer(CurI_R) * wDryMix_R) * GlobalVolume

                ReadI_L = ReadI_L - 1 And IndexMask
                ReadI_R = ReadI_R - 1 And IndexMask
                ' The counter is masked to stay below 2^30, so the increment cannot overflow
                ' Integer.
                LFOSampleCounter = LFOSampleCounter + 1 And &H3FFFFFFF
            Next
        Else
            Dim CurI_R As Integer
            Dim ReadI As Integer

            For ReadI = 0 To LastSample
                CurI_R = ReadI + RequestedSamples

                DelayBufferL(DelayBufferWriteI) = Buffer(ReadI) + FeedbackSample_L
                DelayBufferR(DelayBufferWriteI) = Buffer(CurI_R) + FeedbackSample_R

                DelayBufferWriteI = DelayBufferWriteI - 1 And IndexMask

                'Calculate Feedback
                FeedbackSample_L = DelayBufferL(ReadI_L) * wFeedbackFactor_L

                'Mix to output buffer
                Buffer(ReadI) = (DelayBufferL(ReadI_L) + Buffer(ReadI) * wDryMix_L) * GlobalVolume

                'Calculate Feedback
                FeedbackSample_R = DelayBufferR(ReadI_R) * wFeedbackFactor_R

                'Mix to output buffer
                Buffer(CurI_R) = (DelayBufferR(ReadI_R) + Buffer(CurI_R) * wDryMix_R) * GlobalVolume

                ReadI_L = ReadI_L - 1 And IndexMask
                ReadI_R = ReadI_R - 1 And IndexMask
            Next
        End If

    End Function

    'ProcessData
    Public Overridable Function ProcessData(ByRef inBuffer() As Single, ByRef outBuffer() As Single, ByVal RequestedSamples As Integer) As Boolean
        ' Same delay and feedback as the path without LFO in ProcessDataReplace, but the input is
        ' left untouched and results are added to outBuffer with +=, so outBuffer must be cleared
        ' or preloaded by the caller.
        Dim LastSample As Integer = RequestedSamples - 1

        Dim ReadI_L As Integer, ReadI_R As Integer
        ReadI_L = DelayBufferWriteI + DelayAddPosition_L And IndexMask
        ReadI_R = DelayBufferWriteI + DelayAddPosition_R And IndexMask
        '-------------------------

        Dim CurI_R As Integer
        Dim ReadI As Integer

        For ReadI = 0 To LastSample
            CurI_R = ReadI + RequestedSamples

            DelayBufferL(DelayBufferWriteI) = inBuffer(ReadI) + FeedbackSample_L
            DelayBufferR(DelayBufferWriteI) = inBuffer(CurI_R) + FeedbackSample_R

            DelayBufferWriteI = DelayBufferWriteI - 1 And IndexMask

            'Calculate Feedback
            FeedbackSample_L = DelayBufferL(ReadI_L) * wFeedbackFactor_L

            'Mix to output buffer
            outBuffer(ReadI) += (DelayBufferL(ReadI_L) + inBuffer(ReadI) * wDryMix_L) * GlobalVolume

            'Calculate Feedback
            FeedbackSample_R = DelayBufferR(ReadI_R) * wFeedbackFactor_R

            'Mix to output buffer
            outBuffer(CurI_R) += (DelayBufferR(ReadI_R) + inBuffer(CurI_R) * wDryMix_R) * GlobalVolume

            ReadI_L = ReadI_L - 1 And IndexMask
            ReadI_R = ReadI_R - 1 And IndexMask
        Next

    End Function


    Public Function Init(ByVal EngineSampleRate As Integer) As Boolean

        wSampleRate = EngineSampleRate

        ' Reassigning the frequency recomputes the LFO step with the new sample rate, which the
        ' setter reads from wSampleRate.
        LFO_Frec = wLFO_Frec

        UpdateParamsToEffectFormat(True)
        Return True
    End Function

    Public Function [Start]() As Boolean
        ' Start clears the carried feedback and the LFO phase but keeps the buffer contents.
        FeedbackSample_L = 0
        FeedbackSample_R = 0
        LFOSampleCounter = 0

        Return True
    End Function

    Public Function [Stop]() As Boolean
        Return True
    End Function

    Public Function Free() As Boolean
        ' Releases both delay buffers.
        Erase DelayBufferL
        Erase DelayBufferR
        Dim ret As Boolean
        Return ret
    End Function

End Class

''' <summary>
''' Processes exactly like DelayObj, except that the LFO value comes from TriangleLFO, whose period
''' the LFO_Frec setter sets.
''' </summary>
Public Class DelayOBJ_TriangleLFO
    Inherits DelayObj


    'ProcessDataReplace
    Public Overrides Function ProcessDataReplace(ByRef Buffer() As Single, ByVal RequestedSamples As Integer) As Boolean
        Dim LastSample As Integer = RequestedSamples - 1

        Dim ReadI_L As Integer, ReadI_R As Integer
        ReadI_L = DelayBufferWriteI + DelayAddPosition_L And IndexMask
        ReadI_R = DelayBufferWriteI + DelayAddPosition_R And IndexMask

        If UseLFO = True Then
            Dim ReadI As Integer
            Dim CurI_R As Integer

            Dim CurSample_LFO As Double
            Dim ReadI_LFO_L As Integer
            Dim ReadI_LFO_R As Integer

            For ReadI = 0 To LastSample
                CurI_R = ReadI + RequestedSamples

                DelayBufferL(DelayBufferWriteI) = Buffer(ReadI) + FeedbackSample_L
                DelayBufferR(DelayBufferWriteI) = Buffer(CurI_R) + FeedbackSample_R

                DelayBufferWriteI = DelayBufferWriteI - 1 And IndexMask

                FeedbackSample_L = DelayBufferL(ReadI_L) * wFeedbackFactor_L
                FeedbackSample_R = DelayBufferR(ReadI_R) * wFeedbackFactor_R

                ' The triangle runs from 1 down to 0 and back over SamplesPerPeriod samples: with
                ' 441000 samples per period, counter 110250 gives |0.5 - 0.25| * 2 = 0.5.
                CurSample_LFO = TriangleLFO.LFOValue(LFOSampleCounter)

                ReadI_LFO_L = ReadI_L + DelayAddPosition_L * LFO_DelayPercentage * CurSample_LFO
                ReadI_LFO_L = ReadI_LFO_L And IndexMask


                ReadI_LFO_R = ReadI_R + DelayAddPosition_R * LFO_DelayPercentage * CurSample_LFO
                ReadI_LFO_R = ReadI_LFO_R And IndexMask

                Buffer(ReadI) = (DelayBufferL(ReadI_LFO_L) + Buffer(ReadI) * wDryMix_L) * GlobalVolume
                Buffer(CurI_R) = (DelayBufferR(ReadI_LFO_R) + Buffer(CurI_R) * wDryMix_R) * GlobalVolume

                ReadI_L = ReadI_L - 1 And IndexMask
                ReadI_R = ReadI_R - 1 And IndexMask
                LFOSampleCounter = LFOSampleCounter + 1 And &H3FFFFFFF
            Next
        Else
            Dim CurI_R As Integer
            Dim ReadI As Integer

            For ReadI = 0 To LastSample
                CurI_R = ReadI + RequestedSamples

                DelayBufferL(DelayBufferWriteI) = Buffer(ReadI) + FeedbackSample_L
                DelayBufferR(DelayBufferWriteI) = Buffer(CurI_R) + FeedbackSample_R

                DelayBufferWriteI = DelayBufferWriteI - 1 And IndexMask

                'Calculate Feedback
                FeedbackSample_L = DelayBufferL(ReadI_L) * wFeedbackFactor_L

                'Mix to output buffer
                Buffer(ReadI) = (DelayBufferL(ReadI_L) + Buffer(ReadI) * wDryMix_L) * GlobalVolume

                'Calculate Feedback
                FeedbackSample_R = DelayBufferR(ReadI_R) * wFeedbackFactor_R

                'Mix to output buffer
                Buffer(CurI_R) = (DelayBufferR(ReadI_R) + Buffer(CurI_R) * wDryMix_R) * GlobalVolume

                ReadI_L = ReadI_L - 1 And IndexMask
                ReadI_R = ReadI_R - 1 And IndexMask
            Next
        End If

    End Function

End Class
End Namespace
