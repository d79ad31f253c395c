''' <summary>
''' Builds the byte payloads for the atoms of an MP4 (M4A) audio file: file type, movie, track and
''' media headers, handler, data reference, sample description with its esds descriptor, the
''' stts/stsc/stsz/stco sample tables, iTunes-style metadata, and free padding. Each nested class
''' derives from AtomWriter.Node, sets Name in its constructor, and overrides ConvertData to fill
''' the inherited Data array. Fixed-layout atoms keep a Pack:=1 sequential structure that
''' ConvertData copies byte for byte through unmanaged memory. ftyp, stco and the metadata atom
''' instead write fields one after another with the inherited writers, which advance Data_WritePos.
''' Callers must fill public fields such as BlockSizeArray, ChunkOffsetArray or the tag strings
''' before calling ConvertData.
''' </summary>
Public Class AtomsTypes


    ''' <summary>
    ''' File-type atom. Its payload is the major brand, a 32-bit brand version and the
    ''' compatible-brand list, written in that order.
    ''' </summary>
    Public Class ftyp_Atom
        Inherits AtomWriter.Node

        ''' <summary>
        ''' Must stay exactly four characters. ConvertData sizes Data by character count, so each
        ''' character must take one byte.
        ''' </summary>
        Public MajorType As String = "M4A "
        Public MajorBrandVersion As Int32 = 0
        ''' <summary>
        ''' Three four-character brands packed into 12 characters. Any change must keep the length a
        ''' multiple of four, or the list will no longer split into whole brands.
        ''' </summary>
        Public CompatibleBrands As String = "M4A mp42isom"

        Public Sub New()
            Name = "ftyp"
        End Sub

        ''' <summary>
        ''' The buffer is sized before the three sequential writes so that they fill it exactly.
        ''' With the defaults that is 4 + 4 + 12 = 20 bytes.
        ''' </summary>
        Public Overrides Sub ConvertData()
            Dim mtLength As Int32 = MajorType.Length
            ReDim Data(mtLength + 4 + CompatibleBrands.Length - 1)
            ' Written starting at the inherited Data_WritePos. Each writer advances that position,
            ' so the version lands right after the four brand bytes.
            WriteStringToByteArray(MajorType)
            WriteInt32ToByteArray(MajorBrandVersion)
            WriteStringToByteArray(CompatibleBrands)

        End Sub

    End Class

    ''' <summary>
    ''' Movie header atom. A version-0 header whose time scale is the sample rate and whose duration
    ''' is counted in samples.
    ''' </summary>
    Public Class mvhd_Atom
        Inherits AtomWriter.Node

        ''' <summary>
        ''' Public so a caller can change individual header fields after construction. The changes
        ''' take effect at the next ConvertData.
        ''' </summary>
        Public DataStruct As AtomDataStruct
        Public Sub New(wSampleRate As UInt32, wDurationInSamples As UInt32, UTCTime As UInt32)
            Name = "mvhd"
            DataStruct = New AtomDataStruct(wSampleRate, wDurationInSamples, UTCTime)
        End Sub

        ''' <summary>
        ''' Same marshalling pattern as every structure-backed atom here. Measure the packed
        ''' structure, copy it into an unmanaged buffer, then copy that buffer into Data. The field
        ''' order of the structure is therefore the byte order of the payload.
        ''' </summary>
        Public Overrides Sub ConvertData()
            ' Because Pack:=1 leaves no padding, this is the plain sum of the field sizes: 100
            ' bytes for this structure.
            Dim wDataStructSize As Int32 = Runtime.InteropServices.Marshal.SizeOf(DataStruct)
            ReDim Data(wDataStructSize - 1)
            Dim wPtr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(wDataStructSize)
            Runtime.InteropServices.Marshal.StructureToPtr(DataStruct, wPtr, True)
            Runtime.InteropServices.Marshal.Copy(wPtr, Data, 0, wDataStructSize)
            ' Data now holds its own copy of the bytes, so the unmanaged buffer can be released at
            ' once.
            Runtime.InteropServices.Marshal.FreeHGlobal(wPtr)
        End Sub

        ''' <summary>
        ''' Field order must not change, because each field sits at a fixed offset in the atom.
        ''' Adding, removing or resizing a field changes both the 100-byte size and every later
        ''' offset.
        ''' </summary>
        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)>
        Public Structure AtomDataStruct

            ''' <summary>
            ''' Left at 0, which selects version 0 with 32-bit times and durations and no flags.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public VersionPlusFlags As Int32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public CreatedUTC_Date As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public ModifiedUTC_Date As UInt32

            ''' <summary>
            ''' Acts as the movie time scale. Duration is counted in samples, so 441000 samples at
            ''' 44100 give 10 seconds.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public SampleRate As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public DurationInSamples As UInt32

            ''' <summary>
            ''' &amp;H10000 is 1.0 in 16.16 fixed point, meaning normal speed.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public fpPlaybackSpeed As UInt32

            ''' <summary>
            ''' &amp;H100 is 1.0 in 8.8 fixed point, meaning full volume.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
            Public fpUserVolume As UInt16

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U8, sizeconst:=8)> _
            Public reserved1 As UInt64

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
            Public reserved2 As UInt16

            ''' <summary>
            ''' The nine values form the display matrix. A and D are set to 1.0 in 16.16 fixed
            ''' point, and the others stay at zero apart from W.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueA As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueB As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueU As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueC As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueD As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueV As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueX As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueY As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueW As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U8, sizeconst:=8)> _
            Public qtPreview As UInt64

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public qtStillPoster As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U8, sizeconst:=8)> _
            Public qtSelectionTime As UInt64

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public qtCurrentTime As UInt32

            ''' <summary>
            ''' Set to 2 because the only track header built here uses TrackID 1.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public nextTrackID As UInt32

            ''' <summary>
            ''' VB structures cannot declare a parameterless constructor, so this one takes the
            ''' header values. Fields not assigned here, such as the reserved and preview fields,
            ''' stay zero. Every assigned value passes through util.toUInt32 or util.toUInt16 before
            ''' it is stored.
            ''' </summary>
            Public Sub New(wSampleRate As UInt32, wDurationInSamples As UInt32, UTCTime As UInt32)
                SampleRate = util.toUInt32(wSampleRate)
                fpPlaybackSpeed = util.toUInt32(&H10000)
                fpUserVolume = util.toUInt16(&H100)
                gmatrixValueA = util.toUInt32(&H10000)
                gmatrixValueD = util.toUInt32(&H10000)
                gmatrixValueW = util.toUInt32(&H10000)
                nextTrackID = util.toUInt32(2)

                DurationInSamples = util.toUInt32(wDurationInSamples)
                CreatedUTC_Date = util.toUInt32(UTCTime)
                ' Creation and modification times are the same caller-supplied value, taken after
                ' its util conversion so both fields hold identical bytes.
                ModifiedUTC_Date = CreatedUTC_Date
            End Sub
        End Structure

    End Class

    ''' <summary>
    ''' Track header atom for the single audio track. Its duration uses the same sample-based time
    ''' scale as the movie header.
    ''' </summary>
    Public Class tkhd_Atom
        Inherits AtomWriter.Node

        Public DataStruct As AtomDataStruct
        Public Sub New(wDurationInSamples As UInt32, UTCTime As UInt32)
            Name = "tkhd"
            DataStruct = New AtomDataStruct(wDurationInSamples, UTCTime)
        End Sub


        Public Overrides Sub ConvertData()
            Dim wDataStructSize As Int32 = Runtime.InteropServices.Marshal.SizeOf(DataStruct)
            ReDim Data(wDataStructSize - 1)
            Dim wPtr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(wDataStructSize)
            Runtime.InteropServices.Marshal.StructureToPtr(DataStruct, wPtr, True)
            Runtime.InteropServices.Marshal.Copy(wPtr, Data, 0, wDataStructSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(wPtr)
        End Sub

        ''' <summary>
        ''' Packed size is 84 bytes: eight 32-bit fields, four 16-bit fields, the nine-value matrix
        ''' and the 8-byte frame size.
        ''' </summary>
        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)>
        Public Structure AtomDataStruct

            ''' <summary>
            ''' The value 7 keeps version 0 in the top byte and sets the low three flag bits, which
            ''' mark the track as enabled, in the movie and in the preview.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public VersionPlusFlags As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public CreatedUTC_Date As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public ModifiedUTC_Date As UInt32

            ''' <summary>
            ''' Must match the track ID that the movie header's nextTrackID of 2 follows.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public TrackID As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public reserved1 As UInt32

            ''' <summary>
            ''' Counted in movie time-scale units, so it takes the same sample count that the movie
            ''' header uses.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public DurationInSamples As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public reserved2 As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public reserved3 As UInt32

            ''' <summary>
            ''' Layer and alternate group stay zero because an audio track has no visual stacking.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
            Public VideoLayer As UInt16

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
            Public qtAlternate As UInt16

            ''' <summary>
            ''' Set to &amp;H100, which is 1.0 in 8.8 fixed point.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
            Public fpTrackVolume As UInt16

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=4)> _
            Public reserved4 As UInt16


            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueA As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueB As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueU As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueC As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueD As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueV As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueX As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueY As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public gmatrixValueW As UInt32

            ''' <summary>
            ''' Eight bytes that stay zero, since an audio track has no width or height.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U8, sizeconst:=4)> _
            Public videoframeSize As UInt64

            ''' <summary>
            ''' Sets only the track's enabled flags, volume, matrix, ID, duration and times. The
            ''' other fields keep their zero defaults.
            ''' </summary>
            Public Sub New(wDurationInSamples As UInt32, UTCTime As UInt32)

                VersionPlusFlags = util.toUInt32(7)
                fpTrackVolume = util.toUInt16(&H100)
                gmatrixValueA = util.toUInt32(&H10000)
                gmatrixValueD = util.toUInt32(&H10000)
                gmatrixValueW = util.toUInt32(&H10000)
                TrackID = util.toUInt32(1)

                DurationInSamples = util.toUInt32(wDurationInSamples)

                CreatedUTC_Date = util.toUInt32(UTCTime)
                ModifiedUTC_Date = CreatedUTC_Date
            End Sub
        End Structure

    End Class

    ''' <summary>
    ''' Media header atom. Its time scale is the sample rate and its duration is a sample count.
    ''' </summary>
    Public Class mdhd_Atom
        Inherits AtomWriter.Node

        Public DataStruct As AtomDataStruct
        Public Sub New(wSampleRate As UInt32, wDurationInSamples As UInt32, UTCTime As UInt32)
            Name = "mdhd"
            DataStruct = New AtomDataStruct(wSampleRate, wDurationInSamples, UTCTime)
        End Sub

        Public Overrides Sub ConvertData()
            Dim wDataStructSize As Int32 = Runtime.InteropServices.Marshal.SizeOf(DataStruct)
            ReDim Data(wDataStructSize - 1)
            Dim wPtr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(wDataStructSize)
            Runtime.InteropServices.Marshal.StructureToPtr(DataStruct, wPtr, True)
            Runtime.InteropServices.Marshal.Copy(wPtr, Data, 0, wDataStructSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(wPtr)
        End Sub

        ''' <summary>
        ''' Packed size is 24 bytes: five 32-bit fields and two 16-bit fields.
        ''' </summary>
        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)>
        Public Structure AtomDataStruct

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public VersionPlusFlags As Int32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public CreatedUTC_Date As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public ModifiedUTC_Date As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public SampleRate As UInt32

            ''' <summary>
            ''' Counted in units of SampleRate, so 441000 at 44100 again describes 10 seconds.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public DurationInSamples As UInt32

            ''' <summary>
            ''' Holds a fixed packed constant set in the constructor.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
            Public IsoLanguagePadding As UInt16

            ''' <summary>
            ''' Stays zero because the constructor never assigns it.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
            Public qtQUality As UInt16

            Public Sub New(wSampleRate As UInt32, wDurationInSamples As UInt32, UTCTime As UInt32)
                SampleRate = util.toUInt32(wSampleRate)
                DurationInSamples = util.toUInt32(wDurationInSamples)
                IsoLanguagePadding = util.toUInt16(&H55C4)

                CreatedUTC_Date = util.toUInt32(UTCTime)
                ModifiedUTC_Date = CreatedUTC_Date
            End Sub
        End Structure

    End Class
    ''' <summary>
    ''' Handler atom declaring the media type of the track.
    ''' </summary>
    Public Class hdlr_Atom
        Inherits AtomWriter.Node

        ''' <summary>
        ''' Built once in the constructor. Only mediaType is non-zero.
        ''' </summary>
        Public DataStruct As AtomDataStruct
        Public Sub New()
            Name = "hdlr"
            DataStruct = New AtomDataStruct(0)
        End Sub

        Public Overrides Sub ConvertData()
            Dim wDataStructSize As Int32 = Runtime.InteropServices.Marshal.SizeOf(DataStruct)
            ReDim Data(wDataStructSize - 1)
            Dim wPtr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(wDataStructSize)
            Runtime.InteropServices.Marshal.StructureToPtr(DataStruct, wPtr, True)
            Runtime.InteropServices.Marshal.Copy(wPtr, Data, 0, wDataStructSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(wPtr)
        End Sub

        ''' <summary>
        ''' Packed size is 26 bytes: six 32-bit fields and a 16-bit end field.
        ''' </summary>
        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)>
        Public Structure AtomDataStruct

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public VersionPlusFlags As Int32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public qtType As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public mediaType As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public qtManufacturer As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public qtReserved1 As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public qtReserved2 As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
            Public endFlag As UInt16

            ''' <summary>
            ''' NoPar exists only because a VB structure cannot declare a parameterless constructor.
            ''' The argument is ignored.
            ''' </summary>
            Public Sub New(NoPar As Int32)
                ' The one non-zero field. It is stored through util.toUInt32 like the numeric
                ' fields elsewhere.
                mediaType = util.toUInt32(&H736F756E)
            End Sub
        End Structure
    End Class


    ''' <summary>
    ''' Sound media header atom. Its payload is 8 bytes, and they are all zero.
    ''' </summary>
    Public Class smhd_Atom
        Inherits AtomWriter.Node

        ''' <summary>
        ''' Never constructed explicitly, so every field keeps its default of zero. A balance of 0
        ''' means centred.
        ''' </summary>
        Public DataStruct As AtomDataStruct

        Public Overrides Sub ConvertData()
            Dim wDataStructSize As Int32 = Runtime.InteropServices.Marshal.SizeOf(DataStruct)
            ReDim Data(wDataStructSize - 1)
            Dim wPtr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(wDataStructSize)
            Runtime.InteropServices.Marshal.StructureToPtr(DataStruct, wPtr, True)
            Runtime.InteropServices.Marshal.Copy(wPtr, Data, 0, wDataStructSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(wPtr)
        End Sub

        ''' <summary>
        ''' Only the name is set. ConvertData marshals the zero-filled structure as it is.
        ''' </summary>
        Public Sub New()
            Name = "smhd"
        End Sub

        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)>
        Public Structure AtomDataStruct
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public VersionPlusFlags As Int32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
            Public audioBalance As UInt16
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
            Public reserved As UInt16
        End Structure
    End Class

    ''' <summary>
    ''' Data reference atom holding a single entry.
    ''' </summary>
    Public Class dref_Atom
        Inherits AtomWriter.Node

        Public DataStruct As AtomDataStruct
        Public Sub New()
            Name = "dref"
            DataStruct = New AtomDataStruct(0)
        End Sub

        Public Overrides Sub ConvertData()
            Dim wDataStructSize As Int32 = Runtime.InteropServices.Marshal.SizeOf(DataStruct)
            ReDim Data(wDataStructSize - 1)
            Dim wPtr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(wDataStructSize)
            Runtime.InteropServices.Marshal.StructureToPtr(DataStruct, wPtr, True)
            Runtime.InteropServices.Marshal.Copy(wPtr, Data, 0, wDataStructSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(wPtr)
        End Sub

        ''' <summary>
        ''' Packed size is 20 bytes: version/flags, entry count, then a 12-byte entry.
        ''' </summary>
        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)>
        Public Structure AtomDataStruct

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public VersionPlusFlags As Int32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public References As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public nextHeaderSize As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public nextHeader As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public nextHeaderVersionPlusFlags As UInt32

            ''' <summary>
            ''' One reference is declared, and the nested entry's size of 12 covers its own size,
            ''' type and version/flags fields. Flags 1 marks the media data as stored in the same
            ''' file, so the entry carries no location.
            ''' </summary>
            Public Sub New(NoPar As Int32)
                References = util.toUInt32(1)
                nextHeaderSize = util.toUInt32(12)
                nextHeader = util.toUInt32(&H75726C20)
                nextHeaderVersionPlusFlags = util.toUInt32(1)
            End Sub

        End Structure

    End Class

    ''' <summary>
    ''' Sample description atom holding one audio sample entry. In the file this entry is followed
    ''' by an esds atom.
    ''' </summary>
    Public Class stsd_Atom
        Inherits AtomWriter.Node

        Public DataStruct As AtomDataStruct
        Public Sub New(wSampleRate As UInt32)
            Name = "stsd"
            DataStruct = New AtomDataStruct(wSampleRate)
        End Sub

        Public Overrides Sub ConvertData()
            Dim wDataStructSize As Int32 = Runtime.InteropServices.Marshal.SizeOf(DataStruct)
            ReDim Data(wDataStructSize - 1)
            Dim wPtr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(wDataStructSize)
            Runtime.InteropServices.Marshal.StructureToPtr(DataStruct, wPtr, True)
            Runtime.InteropServices.Marshal.Copy(wPtr, Data, 0, wDataStructSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(wPtr)
        End Sub

        ''' <summary>
        ''' Packed size is 44 bytes. The 36 bytes from SampleDescriptionSize through Unknown2 form
        ''' the sample entry.
        ''' </summary>
        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)>
        Public Structure AtomDataStruct

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public VersionPlusFlags As Int32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public NumberOfEntries As UInt32

            ''' <summary>
            ''' Set to 87. That is this entry's 36 bytes plus a 51-byte esds atom, which is its
            ''' 43-byte payload with an 8-byte size and name header. Changing either layout means
            ''' updating this constant.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public SampleDescriptionSize As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public DataType As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public Reserved1 As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
             Public Reserved2 As UInt16

            ''' <summary>
            ''' Set to 1, which points at the single entry of the data reference atom.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
             Public DataReferenceIndex As UInt16

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U8, sizeconst:=8)> _
             Public Reserved3 As UInt64

            ''' <summary>
            ''' Fixed at 2 channels and 16 bits per sample, whatever the source provides.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
             Public TotalChannels As UInt16

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
             Public BitsPerSamples As UInt16

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
             Public Unknown1 As UInt16

            ''' <summary>
            ''' Followed by the 2-byte Unknown2, so this field and Unknown2 together take six bytes.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public SampleRate As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
            Public Unknown2 As UInt16

            Public Sub New(wSampleRate As UInt32)
                NumberOfEntries = util.toUInt32(1)
                SampleRate = util.toUInt32(wSampleRate)
                SampleDescriptionSize = util.toUInt32(87)
                DataType = util.toUInt32(&H6D703461)
                DataReferenceIndex = util.toUInt16(1)
                TotalChannels = util.toUInt16(2)
                BitsPerSamples = util.toUInt16(16)

            End Sub
        End Structure
    End Class

    ''' <summary>
    ''' Elementary stream descriptor atom. It holds nested MPEG-4 descriptors, each written as a
    ''' tag, a length and a body.
    ''' </summary>
    Public Class esds_Atom
        Inherits AtomWriter.Node

        Public DataStruct As AtomDataStruct
        Public Sub New(wAvgBitRate As UInt32)
            Name = "esds"
            DataStruct = New AtomDataStruct(wAvgBitRate)
        End Sub

        Public Overrides Sub ConvertData()
            Dim wDataStructSize As Int32 = Runtime.InteropServices.Marshal.SizeOf(DataStruct)
            ReDim Data(wDataStructSize - 1)
            Dim wPtr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(wDataStructSize)
            Runtime.InteropServices.Marshal.StructureToPtr(DataStruct, wPtr, True)
            Runtime.InteropServices.Marshal.Copy(wPtr, Data, 0, wDataStructSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(wPtr)
        End Sub

        ''' <summary>
        ''' Packed size is 43 bytes: 4 for version/flags, 5 for the outer descriptor header and 34
        ''' for its body.
        ''' </summary>
        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)>
        Public Structure AtomDataStruct
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public VersionPlusFlags As Int32
            ''' <summary>
            ''' Tag 3 opens the ES descriptor, whose body runs from ES_ID through SLValue.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ESTypeFlag As Byte
            ''' <summary>
            ''' Each length is stored as three &amp;H80 bytes and then the real length byte.
            ''' &amp;H80 sets the continuation bit with a zero value, so the four bytes still decode
            ''' to the last byte's value.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ExtendedDescriptor1_B1 As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ExtendedDescriptor1_B2 As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ExtendedDescriptor1_B3 As Byte
            ''' <summary>
            ''' The value &amp;H22 = 34 is worked out as: ES_ID 2 + priority 1 + decoder descriptor
            ''' (5 header + 20 body) + SL descriptor (5 header + 1 body) = 34.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public DescriptorLength As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=1)> _
            Public ES_ID As UInt16
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ES_Priority As Byte
            ''' <summary>
            ''' Tag 4 opens the decoder configuration descriptor.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public DecoderDescTypeTag As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ExtendedDescriptor2_B1 As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ExtendedDescriptor2_B2 As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ExtendedDescriptor2_B3 As Byte
            ''' <summary>
            ''' The value &amp;H14 = 20 is worked out as: type 1 + flags 1 + buffer size 3 + maximum
            ''' bitrate 4 + average bitrate 4 + decoder-specific descriptor (5 header + 2 body) =
            ''' 20.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public DescriptorLength2 As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ObjectTypeID As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ObjectFlags As Byte
            ''' <summary>
            ''' These three single bytes together form the 24-bit buffer-size field, highest byte
            ''' first.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public BufferSizeB1 As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public BufferSizeB2 As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public BufferSizeB3 As Byte
            ''' <summary>
            ''' Each bitrate is a 32-bit value. The maximum is a fixed constant, while the average
            ''' comes from the caller.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public MaximumBitrate As UInt32
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public AvgBitrate As UInt32
            ''' <summary>
            ''' Tag 5 opens the decoder-specific information. Its 2-byte body is ESHeaderStartBytes.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public DecoderDescTypeTag2 As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ExtendedDescriptor3_B1 As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ExtendedDescriptor3_B2 As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ExtendedDescriptor3_B3 As Byte
            ''' <summary>
            ''' Set to 2, which covers exactly the 16-bit ESHeaderStartBytes that follows.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public DescriptorLength3 As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U2, sizeconst:=2)> _
             Public ESHeaderStartBytes As UInt16

            ''' <summary>
            ''' Tag 6 opens the SL configuration descriptor. Its 1-byte body is SLValue.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public SLConfigDescTypeTag As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ExtendedDescriptor4_B1 As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ExtendedDescriptor4_B2 As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public ExtendedDescriptor4_B3 As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public DescriptorLength4 As Byte
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U1, sizeconst:=1)> _
            Public SLValue As Byte

            ''' <summary>
            ''' Fixes every descriptor byte. Only AvgBitrate depends on the caller. Any change to
            ''' the field list must be matched in the three length bytes computed above and in the
            ''' 87 used by the sample description.
            ''' </summary>
            Public Sub New(wAvgBitRate As UInt32)
                ESTypeFlag = &H3
                ExtendedDescriptor1_B1 = &H80
                ExtendedDescriptor1_B2 = &H80
                ExtendedDescriptor1_B3 = &H80
                DescriptorLength = &H22
                DecoderDescTypeTag = &H4
                ExtendedDescriptor2_B1 = &H80
                ExtendedDescriptor2_B2 = &H80
                ExtendedDescriptor2_B3 = &H80
                DescriptorLength2 = &H14
                ObjectTypeID = &H40
                ObjectFlags = &H15
                BufferSizeB1 = &H0
                BufferSizeB2 = &H18
                BufferSizeB3 = &H0
                MaximumBitrate = util.toUInt32(&H6AEF8)
                AvgBitrate = util.toUInt32(wAvgBitRate)
                DecoderDescTypeTag2 = &H5
                ExtendedDescriptor3_B1 = &H80
                ExtendedDescriptor3_B2 = &H80
                ExtendedDescriptor3_B3 = &H80
                DescriptorLength3 = &H2
                ESHeaderStartBytes = util.toUInt16(&H1210)
                SLConfigDescTypeTag = &H6
                ExtendedDescriptor4_B1 = &H80
                ExtendedDescriptor4_B2 = &H80
                ExtendedDescriptor4_B3 = &H80
                DescriptorLength4 = &H1
                SLValue = &H2

            End Sub
        End Structure
    End Class


    ''' <summary>
    ''' Time-to-sample atom holding a single run in which every block lasts 1024 samples.
    ''' </summary>
    Public Class stts_Atom
        Inherits AtomWriter.Node

        Public DataStruct As AtomDataStruct

        ''' <summary>
        ''' Fills the fields directly rather than calling the structure's constructor. Par2 is not
        ''' used.
        ''' </summary>
        Public Sub New(BlockCount As UInt32, Par2 As Int32)
            DataStruct.NumberOfTimes = util.toUInt32(1)
            DataStruct.framecount = util.toUInt32(BlockCount)
            ' Each block covers 1024 samples, so BlockCount × 1024 should equal the duration given
            ' to the headers.
            DataStruct.frameSize = util.toUInt32(1024)
            Name = "stts"
        End Sub

        Public Overrides Sub ConvertData()
            Dim wDataStructSize As Int32 = Runtime.InteropServices.Marshal.SizeOf(DataStruct)
            ReDim Data(wDataStructSize - 1)
            Dim wPtr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(wDataStructSize)
            Runtime.InteropServices.Marshal.StructureToPtr(DataStruct, wPtr, True)
            Runtime.InteropServices.Marshal.Copy(wPtr, Data, 0, wDataStructSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(wPtr)
        End Sub


        ''' <summary>
        ''' Packed size is 16 bytes: version/flags, an entry count of 1, then one count/duration
        ''' pair.
        ''' </summary>
        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)>
        Public Structure AtomDataStruct

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public VersionPlusFlags As Int32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public NumberOfTimes As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public framecount As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public frameSize As UInt32

            ''' <summary>
            ''' Derives the block count from a sample total by integer division. For example, 441000
            ''' \ 1024 = 430, and the 680 leftover samples are not counted.
            ''' </summary>
            Public Sub New(wDurationInSamples As UInt32)
                NumberOfTimes = util.toUInt32(1)
                framecount = util.toUInt32(wDurationInSamples \ 1024)
                frameSize = util.toUInt32(1024)
            End Sub

        End Structure
    End Class

    ''' <summary>
    ''' Sample-to-chunk atom. Its two entries describe the first run of chunks and the final chunk,
    ''' which may be shorter.
    ''' </summary>
    Public Class stsc_Atom
        Inherits AtomWriter.Node

        Public DataStruct As AtomDataStruct
        Public Sub New()
            Name = "stsc"
            DataStruct = New AtomDataStruct(0)
        End Sub

        ''' <summary>
        ''' Runs util.toUInt32 over the six chunk fields in place. Each call converts the stored
        ''' values again, so it belongs after the caller has assigned them and before ConvertData.
        ''' </summary>
        Public Sub UpdateDataStruct()
            DataStruct.FirstChunkStartIndex = util.toUInt32(DataStruct.FirstChunkStartIndex)
            DataStruct.FirstChunkID = util.toUInt32(DataStruct.FirstChunkID)
            DataStruct.FirstSamplesPerChunk = util.toUInt32(DataStruct.FirstSamplesPerChunk)
            DataStruct.LastChunkID = util.toUInt32(DataStruct.LastChunkID)
            DataStruct.LastChunkStartIndex = util.toUInt32(DataStruct.LastChunkStartIndex)
            DataStruct.LastSamplesPerChunk = util.toUInt32(DataStruct.LastSamplesPerChunk)
        End Sub

        ''' <summary>
        ''' ConvertData may rewrite NumberOfEntries and FirstSamplesPerChunk on the public
        ''' DataStruct, so the structure is changed by the call itself.
        ''' </summary>
        Public Overrides Sub ConvertData()
            ' With a single chunk both entries would start at chunk 1: only one entry is written,
            ' holding the last chunk's block count.
            Dim SingleChunk As Boolean = DataStruct.LastChunkStartIndex = DataStruct.FirstChunkStartIndex
            If SingleChunk Then
                DataStruct.NumberOfEntries = util.toUInt32(1)
                DataStruct.FirstSamplesPerChunk = DataStruct.LastSamplesPerChunk
            End If
            Dim wDataStructSize As Int32 = Runtime.InteropServices.Marshal.SizeOf(DataStruct)
            ReDim Data(wDataStructSize - 1)
            Dim wPtr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(wDataStructSize)
            Runtime.InteropServices.Marshal.StructureToPtr(DataStruct, wPtr, True)
            Runtime.InteropServices.Marshal.Copy(wPtr, Data, 0, wDataStructSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(wPtr)
            ' Keeps 20 bytes: version/flags, the entry count and the first entry's three fields.
            ' The unused second entry is dropped, so the payload matches the count of 1.
            If SingleChunk Then ReDim Preserve Data(19)
        End Sub


        ''' <summary>
        ''' Packed size is 32 bytes: version/flags, an entry count and two entries of first chunk,
        ''' samples per chunk and description ID.
        ''' </summary>
        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)>
        Public Structure AtomDataStruct

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public VersionPlusFlags As Int32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public NumberOfEntries As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public FirstChunkStartIndex As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public FirstSamplesPerChunk As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public FirstChunkID As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public LastChunkStartIndex As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public LastSamplesPerChunk As UInt32

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public LastChunkID As UInt32

            ''' <summary>
            ''' Assumes two entries that both start at chunk 1 and use description 1. The caller is
            ''' expected to supply LastChunkStartIndex and both samples-per-chunk values.
            ''' </summary>
            Public Sub New(NoPar As UInt32)
                NumberOfEntries = util.toUInt32(2)
                FirstChunkStartIndex = util.toUInt32(1)
                FirstChunkID = util.toUInt32(1)
                LastChunkID = util.toUInt32(1)
            End Sub
        End Structure
    End Class

    ''' <summary>
    ''' Sample-size atom that lists the byte size of every encoded block.
    ''' </summary>
    Public Class stsz_Atom
        Inherits AtomWriter.Node

        ''' <summary>
        ''' Must be assigned before ConvertData. Its values are converted one by one when the
        ''' payload is built.
        ''' </summary>
        Public BlockSizeArray As UInt32()
        Public DataStruct As AtomDataStruct
        Public Sub New(wTotalBlocks As UInt32)
            Name = "stsz"
            DataStruct = New AtomDataStruct(wTotalBlocks)
        End Sub

        Public Overrides Sub ConvertData()
            ' Without the array there is nothing to list, so the conversion stops with an
            ' exception. An empty array is allowed and yields a 12-byte payload.
            If BlockSizeArray Is Nothing Then Throw New Exception("ConvertData" & vbCrLf & "STSZ Box: BlockArraySize is empty")
            Dim wU32array As UInt32() = New UInt32(BlockSizeArray.Count - 1) {}
            Dim wI32array As Int32() = New Int32(BlockSizeArray.Count - 1) {}
            For cnt As Int32 = 0 To BlockSizeArray.Count - 1
                wU32array(cnt) = util.toUInt32(BlockSizeArray(cnt))
            Next
            ' Marshal.Copy has no UInt32 overload, so the converted values are reinterpreted bit
            ' for bit as Int32 before the copy.
            Buffer.BlockCopy(wU32array, 0, wI32array, 0, BlockSizeArray.Count * 4)

            ' The fixed 12-byte header plus four bytes per block. For example, 3 blocks give 12 +
            ' 12 = 24 bytes.
            Dim wDataStructSize As Int32 = Runtime.InteropServices.Marshal.SizeOf(DataStruct) + BlockSizeArray.Count * 4
            ReDim Data(wDataStructSize - 1)
            Dim wPtr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(wDataStructSize)
            Runtime.InteropServices.Marshal.StructureToPtr(DataStruct, wPtr, True)
            ' Points just past the marshalled header, so the size table follows it without a gap.
            Dim wPtrCrtStruct As IntPtr = New IntPtr(wPtr.ToInt64 + Runtime.InteropServices.Marshal.SizeOf(DataStruct))
            Runtime.InteropServices.Marshal.Copy(wI32array, 0, wPtrCrtStruct, BlockSizeArray.Count)
            Runtime.InteropServices.Marshal.Copy(wPtr, Data, 0, wDataStructSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(wPtr)
        End Sub

        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)>
        Public Structure AtomDataStruct
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public VersionPlusFlags As Int32

            ''' <summary>
            ''' Left at 0, which means blocks differ in size and are listed one by one after the
            ''' header.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public BlockByteSize As UInt32

            ''' <summary>
            ''' Set at construction and not compared with BlockSizeArray.Count. The caller must keep
            ''' the two in step.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.U4, sizeconst:=4)> _
            Public TotalBlocks As UInt32

            Public Sub New(wTotalBlocks As UInt32)
                TotalBlocks = util.toUInt32(wTotalBlocks)
            End Sub
        End Structure
    End Class


    ''' <summary>
    ''' Chunk-offset atom listing the file position of each chunk as a 32-bit value.
    ''' </summary>
    Public Class stco_Atom
        Inherits AtomWriter.Node

        ''' <summary>
        ''' Starts at -1 and becomes the stream position where the atom starts once WriteToStream
        ''' runs. A caller can use it to find the atom in the written file.
        ''' </summary>
        Public WrittenAtByte As Int64
        Public ChunkOffsetArray As UInt32()

        Public Overrides Sub ConvertData()
            ' Without the array there is nothing to list, so the conversion stops with an
            ' exception.
            If ChunkOffsetArray Is Nothing Then Throw New Exception("ConvertData" & vbCrLf & "STCO Box: ChunkOffsetArray is empty")
            ' Reset so the two header writes below land at bytes 0 to 7 rather than after earlier
            ' content.
            Data_WritePos = 0
            Dim wU32array As UInt32() = New UInt32(ChunkOffsetArray.Count - 1) {}
            Dim wI32array As Int32() = New Int32(ChunkOffsetArray.Count - 1) {}
            For cnt As Int32 = 0 To ChunkOffsetArray.Count - 1
                wU32array(cnt) = util.toUInt32(ChunkOffsetArray(cnt))
            Next
            ' Eight header bytes plus four per chunk. For example, 2 chunks give 16 bytes.
            Dim cntDataBytes As Int32 = ChunkOffsetArray.Count * 4 + 8
            ReDim Data(cntDataBytes - 1)
            ' The offsets go in first at byte 8. The header is written after them into the
            ' reserved first eight bytes.
            Buffer.BlockCopy(wU32array, 0, Data, 8, ChunkOffsetArray.Count * 4)
            ' Version/flags of 0, followed by the entry count taken from the array length.
            WriteInt32ToByteArray(0)
            WriteInt32ToByteArray(ChunkOffsetArray.Count)
        End Sub

        Public Sub New()
            WrittenAtByte = -1
            Name = "stco"
        End Sub

        ''' <summary>
        ''' Records the position before delegating, so WrittenAtByte marks the first byte of this
        ''' atom.
        ''' </summary>
        Public Overrides Function WriteToStream(wStream As System.IO.FileStream) As Boolean
            WrittenAtByte = wStream.Position
            WriteToStream = MyBase.WriteToStream(wStream)

        End Function
    End Class

    ''' <summary>
    ''' User-data atom that carries the metadata. Unlike the other atoms it builds its own udta,
    ''' meta, hdlr and ilst headers inside Data and writes Data to the stream as it is.
    ''' </summary>
    Public Class udta_mdir_Atom
        Inherits AtomWriter.Node

        Public tagTitle As String = ""
        Public tagArtist As String = ""
        Public tagAlbum As String = ""
        Public tagTrackN As Int32
        Public tagTotalTracks As Int32
        Public tagGenre As String = ""
        Public tagYear As String = ""
        Public tagComment As String = ""
        Public tagEncodedBy As String = ""


        ''' <summary>
        ''' Becomes True only after ConvertData has built a complete udta. WriteToStream refuses to
        ''' write without it.
        ''' </summary>
        Private wValidData As Boolean = False
        Public ReadOnly Property ValidData As Boolean
            Get
                Return wValidData
            End Get
        End Property
        ''' <summary>
        ''' Reports the size of Data, which already includes the udta header. If Data has never been
        ''' allocated, it reports 0.
        ''' </summary>
        Public Overrides ReadOnly Property Length As UInt32
            Get
                Try
                    Length = Data.Length
                Catch ex As Exception
                    Length = 0
                End Try
            End Get
        End Property
        ''' <summary>
        ''' First writes the tag entries at the start of Data. Then it saves them, rebuilds Data
        ''' with the nested headers in front, and appends the saved entries.
        ''' </summary>
        Public Overrides Sub ConvertData()
            wValidData = False
            If Write_ilst_Tags() = True Then
                Dim CntiLstTotalBytes As Int32 = Data_WritePos  'save length of ilst, stored as byte array in data, without udta header
                ' Sized one byte larger than needed. Only CntiLstTotalBytes are copied and later
                ' used.
                Dim ilstData As Byte() = New Byte(CntiLstTotalBytes) {}
                Array.Copy(Data, ilstData, CntiLstTotalBytes)
                ReDim Data(CntiLstTotalBytes + 200) 'resize array to save new total udta + meta + ilst
                ' The wrapper takes 61 bytes: udta header 8, meta header and version 12, hdlr 33,
                ' ilst header 8. The 200 spare bytes cover that before the final trim.
                Data_WritePos = 0 'restart cnt, will write from 0

                'udta total bytes to write at beginning of udta
                Dim udtaTotal As Int32 = CntiLstTotalBytes + 61
                WriteInt32ToByteArray(udtaTotal)
                WriteStringToByteArray("udta")

                'meta total bytes to write at beginning of meta
                Dim metaTotalBytes As Int32 = udtaTotal - 8
                ' The meta size excludes only the 8-byte udta header, so it is udtaTotal - 8.
                WriteInt32ToByteArray(metaTotalBytes) ' minus current header, udta already written

                WriteStringToByteArray("meta")
                ' Version/flags of the meta atom, which precede its child atoms.
                WriteInt32ToByteArray(0)
                ' The handler is 33 bytes: size, name, version/flags, pre-defined, type and three
                ' words make 24, and the 9 bytes skipped below give 33.
                WriteInt32ToByteArray(33)
                WriteStringToByteArray("hdlr")
                WriteInt32ToByteArray(0)
                WriteInt32ToByteArray(0)
                WriteStringToByteArray("mdir")
                WriteInt32ToByteArray(0)
                ' Leaves nine zero bytes, which the fresh ReDim has already cleared, to end the
                ' handler.
                Data_WritePos += 9
                ' The ilst size covers its own 8-byte header plus the saved entries.
                WriteInt32ToByteArray(CntiLstTotalBytes + 8)
                WriteStringToByteArray("ilst")

                'append iLst Data
                Array.Copy(ilstData, 0, Me.Data, Data_WritePos, CntiLstTotalBytes)

                'Used real space size
                ReDim Preserve Data(Data_WritePos + CntiLstTotalBytes - 1)

                ' Set only on this path. When no tag has content, ConvertData leaves the flag
                ' False and Data holds no udta.
                wValidData = True
            End If
        End Sub

        ''' <summary>
        ''' Writes Data directly, headers included, instead of calling the base writer. It throws
        ''' when ConvertData found no tags.
        ''' </summary>
        Public Overrides Function WriteToStream(wStream As IO.FileStream) As Boolean
            If wValidData = True Then
                wStream.Write(Data, 0, Data.Count)
            Else
                Throw New Exception("udta: WriteToStream Error" & vbCrLf & "No data available")
            End If
        End Function

        ''' <summary>
        ''' Writes one ilst entry for each non-empty tag into a fresh Data, starting at
        ''' Data_WritePos. It returns False when there is nothing to write.
        ''' </summary>
        Private Function Write_ilst_Tags() As Boolean
            Dim wTotalTagsTextLength As Int32 = System.Text.Encoding.UTF8.GetByteCount(tagTitle + tagArtist + tagAlbum + tagGenre + tagYear + tagComment + tagEncodedBy)
            ' Nothing is written when all text tags are empty and the track number is 0. In that
            ' case ConvertData leaves wValidData False.
            If wTotalTagsTextLength + tagTrackN = 0 Then Return False 'if no tags return False
            ' Worst-case tag overhead is 7 text tags × 24 + 32 for trkn = 200 bytes. This is well
            ' under the 1000 spare bytes; the text is counted in its UTF-8 bytes.
            ReDim Data(wTotalTagsTextLength + 1000)  'will auto increase, just plenty space

            ' Entries are written in a fixed order: title, artist, album, track number, genre,
            ' year, comment, encoder. Each name is a four-character code.
            Tag_WriteString(tagTitle, Chr(&HA9) + "nam")
            Tag_WriteString(tagArtist, Chr(&HA9) + "ART")
            Tag_WriteString(tagAlbum, Chr(&HA9) + "alb")
            ' Written only for a non-zero track number. tagTotalTracks alone does not produce an
            ' entry.
            If tagTrackN <> 0 Then Tag_WriteTrackNumber(tagTrackN, tagTotalTracks)
            Tag_WriteString(tagGenre, Chr(&HA9) + "gen")
            Tag_WriteString(tagYear, Chr(&HA9) + "day")
            Tag_WriteString(tagComment, Chr(&HA9) + "cmt")
            Tag_WriteString(tagEncodedBy, Chr(&HA9) + "too")
            Return True

        End Function

        ''' <summary>
        ''' Writes one text entry: a tag atom that wraps a data atom containing the UTF-8 text.
        ''' </summary>
        Private Sub Tag_WriteString(Text As String, tagName As String)
            ' Empty strings produce no entry at all, so absent tags take no space.
            If Text = "" Then Exit Sub
            ' The 24 bytes are the tag size, tag name, data-box size, "data", type and locale, at
            ' 4 bytes each. Type 1 means UTF-8 text, so the size counts the UTF-8 bytes.
            Dim TextBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(Text)
            ' For example, "Hi" gives 2 + 24 = 26 bytes for the tag atom and 26 - 8 = 18 for the
            ' inner data atom. A two-byte UTF-8 character such as "é" adds 2, not 1.
            Dim tagLength As Int32 = TextBytes.Length + 24
            WriteInt32ToByteArray(tagLength)
            WriteStringToByteArray(tagName)
            WriteInt32ToByteArray(tagLength - 8)
            WriteStringToByteArray("data")
            WriteInt32ToByteArray(1)
            WriteInt32ToByteArray(0)
            ' The text bytes are copied straight into Data and the position is advanced by hand,
            ' because they are not written through the string writer.
            Array.Copy(TextBytes, 0, Data, Data_WritePos, TextBytes.Length)
            Data_WritePos += TextBytes.Length
        End Sub

        ''' <summary>
        ''' Writes a fixed 32-byte trkn entry: 8 bytes of tag header, 8 of data header, 8 of type
        ''' and locale, then 8 bytes of payload.
        ''' </summary>
        Private Sub Tag_WriteTrackNumber(TrackN As Int32, TotalTracks As Int32)
            Dim wlength As Int32 = 32
            WriteInt32ToByteArray(wlength)
            WriteStringToByteArray("trkn")
            WriteInt32ToByteArray(wlength - 8)
            WriteStringToByteArray("data")
            ' Type 0 marks binary data, unlike the type 1 used for text tags.
            WriteInt32ToByteArray(0)
            WriteInt32ToByteArray(0)
            WriteInt32ToByteArray(TrackN)
            ' Shifting by 16 places the total in the upper half of the last word. For track 3 of
            ' 12 the two words are 3 and &HC0000, giving 16-bit track and total values between
            ' zero padding. A total above 65535 loses its high bits.
            WriteInt32ToByteArray(TotalTracks << 16)
        End Sub
    End Class

    ''' <summary>
    ''' Free-space atom whose payload is FreeDataSize zero bytes. It is used as padding.
    ''' </summary>
    Public Class free_Atom
        Inherits AtomWriter.Node
        Public Sub New(FreeDataSize As Int32)
            Name = "free"

            ' A size of 0 gives an empty payload, because New Byte(-1) {} creates an empty array.
            Data = New Byte(FreeDataSize - 1) {}
        End Sub
    End Class

End Class
