Imports System.Runtime.InteropServices
Imports MediaFoundation
Imports MediaFoundation.Misc
Imports MediaFoundation.MFAttributesClsid

''' <summary>
''' Media type helpers for the reader/writer: copies of types, the H.264 output type built from a
''' video type, the AAC output type, and a debug listing of a type's attributes.
''' </summary>
Public Module WMFUtil

    ''' <summary>
    ''' Values are bytes per second, the unit MF_MT_AUDIO_AVG_BYTES_PER_SECOND takes; kbps96 is
    ''' 96000 bits / 8 = 12000 bytes.
    ''' </summary>
    Public Enum AAC_AvgBytesPerSecondEnum As UInteger
        kbps96 = 12000UI
        kbps128 = 16000UI
        kbps160 = 20000UI
        kbps192 = 24000UI
    End Enum

    Public Function CloneIMFMediaType(ByVal pType As IMFMediaType) As IMFMediaType
        Dim wClone As IMFMediaType = Nothing
        If MFExtern.MFCreateMediaType(wClone) <> 0 Then Return Nothing
        pType.CopyAllItems(wClone)
        Return wClone
    End Function

    ''' <summary>
    ''' A new H.264 video type with the source's frame size, frame rate, pixel aspect ratio,
    ''' interlace mode and average bit rate; attributes the source lacks are left out.
    ''' </summary>
    Public Function CopyVideoMediaAttributes(ByVal pSource As IMFMediaType) As IMFMediaType
        Dim wType As IMFMediaType = Nothing
        If MFExtern.MFCreateMediaType(wType) <> 0 Then Return Nothing
        wType.SetGUID(MF_MT_MAJOR_TYPE, MFMediaType.Video)
        wType.SetGUID(MF_MT_SUBTYPE, MFMediaType.H264)
        For Each wKey As Guid In {MF_MT_FRAME_SIZE, MF_MT_FRAME_RATE, MF_MT_PIXEL_ASPECT_RATIO, MF_MT_INTERLACE_MODE, MF_MT_AVG_BITRATE}
            Dim wValue As New PropVariant
            If pSource.GetItem(wKey, wValue) = 0 Then wType.SetItem(wKey, wValue)
        Next
        Return wType
    End Function

    ''' <summary>
    ''' Only AvgBytesPerSecond selects the bitrate; the other values describe the PCM input and must
    ''' match it. On failure it shows a message box and returns False instead of throwing.
    ''' </summary>
    Public Function SetAACMediaType(ByVal pType As IMFMediaType, ByVal sampleRate As UInteger, ByVal bitsPerSample As UInteger, ByVal cChannels As UInteger, ByVal AvgBytesPerSecond As AAC_AvgBytesPerSecondEnum) As Boolean
        Dim hr As Integer

        Try
            hr = pType.SetGUID(MF_MT_MAJOR_TYPE, MFMediaType.Audio)
            MFError.ThrowExceptionForHR(hr)
            hr = pType.SetGUID(MF_MT_SUBTYPE, MFMediaType.AAC)
            MFError.ThrowExceptionForHR(hr)
            hr = pType.SetUINT32(MF_MT_AUDIO_BITS_PER_SAMPLE, CType(bitsPerSample, Integer))
            MFError.ThrowExceptionForHR(hr)
            hr = pType.SetUINT32(MF_MT_AUDIO_SAMPLES_PER_SECOND, CType(sampleRate, Integer))
            MFError.ThrowExceptionForHR(hr)
            hr = pType.SetUINT32(MF_MT_AUDIO_NUM_CHANNELS, CType(cChannels, Integer))
            MFError.ThrowExceptionForHR(hr)
            hr = pType.SetUINT32(MF_MT_AUDIO_AVG_BYTES_PER_SECOND, CType(AvgBytesPerSecond, Integer))
            MFError.ThrowExceptionForHR(hr)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Releases a COM object; an object that is no COM object (a managed stand-in) is left alone.
    ''' </summary>
    Public Sub ReleaseCom(ByVal o As Object)
        If Marshal.IsComObject(o) Then Marshal.ReleaseComObject(o)
    End Sub

    Public Sub PrintMediaTypeAttributes(ByVal pType As IMFMediaType)
        Dim wCount As Integer
        If pType Is Nothing OrElse pType.GetCount(wCount) <> 0 Then Exit Sub
        For i As Integer = 0 To wCount - 1
            Dim wKey As Guid
            Dim wValue As New PropVariant
            If pType.GetItemByIndex(i, wKey, wValue) <> 0 Then Continue For
            Dim wName As String = Nothing
            For Each wField In GetType(MFAttributesClsid).GetFields()
                If wKey.Equals(wField.GetValue(Nothing)) Then wName = wField.Name
            Next
            Debug.Print(If(wName, wKey.ToString()) & " = " & wValue.ToString())
        Next
    End Sub

End Module
