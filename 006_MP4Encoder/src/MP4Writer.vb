' Writes a single-track AAC audio file in MP4 form from AAC bytes held in memory and a list of the
' size of each AAC block. WriteToFile builds the moov tree: mvhd, then trak with tkhd and mdia,
' which holds mdhd, hdlr and minf, which in turn holds smhd, dinf/dref and an stbl with stsd/esds,
' stts, stsc, stsz and stco. It has every atom compute its bytes, then writes the atoms one by
' one, each parent before its children. A free atom, the mdat header and the AAC data follow.
' Chunk offsets start out relative to the start of the AAC data and become file offsets only once
' the mdat position is known, after which stco is rebuilt and written again at its recorded
' position.
Imports MediaFoundation.Misc
Imports MP4_Encoder.AtomsTypes
Imports MP4_Encoder.AtomWriter
Public Class MP4Writer
    Public AACDataBlockSize_List As New List(Of Integer)
    Public AACData As Byte()
    Public AACDataSizeBytes As Integer
    Public SampleRate As Integer = 44100
    Public Channels As Integer = 2
    Public AverageBitrate As Integer = 192000
    Public SampleSizeBits As Integer = 16
    Public DurationInSamples As Integer = 0
    Public Tags As New udta_mdir_Atom
    ''' <summary>
    ''' Every chunk except the last holds exactly 21 AAC blocks, stored next to each other in mdat.
    ''' </summary>
    Const RawBlocksPerChunk As Integer = 21
    ''' <summary>
    ''' PCM sample frames that one AAC block decodes to; also the divisor in MaximumBitRate.
    ''' </summary>
    Const AACBlockPCMSamples As Integer = 1024

    Dim wAACDataBlockSizeARRAY As UInteger()
    ''' <summary>
    ''' Built once from AACDataBlockSize_List and then cached, so later changes to the list are not
    ''' reflected; an empty list gives an empty array.
    ''' </summary>
    Private ReadOnly Property AACDataBlockSizeARRAY As UInteger()
        Get
            If Me.wAACDataBlockSizeARRAY IsNot Nothing Then Return Me.wAACDataBlockSizeARRAY
            Dim wARRAY As Integer() = Me.AACDataBlockSize_List.ToArray
            ReDim Me.wAACDataBlockSizeARRAY(Enumerable.Count(wARRAY) - 1)
            ' Block-copies the Int32 bytes into the UInteger array, 4 bytes per entry, so each
            ' size is reinterpreted without a range check.
            Buffer.BlockCopy(wARRAY, 0, Me.wAACDataBlockSizeARRAY, 0, Enumerable.Count(wARRAY) * 4)
            Return Me.wAACDataBlockSizeARRAY
        End Get
    End Property
    Dim ChunksOffset As UInteger()

    ''' <summary>
    ''' Scales the largest block to bits per second as SampleRate * 8 * (maxLen / 1024); one block
    ''' holds all channels. A 768-byte block at 44100 Hz gives 44100 * 8 * 0.75 = 264600. Returns 0
    ''' when the list is Nothing or empty.
    ''' </summary>
    Private ReadOnly Property MaximumBitRate() As UInteger
        Get
            If Me.AACDataBlockSize_List Is Nothing Then Return 0
            Dim maxLen As Integer = 0
            For Each item As Integer In Me.AACDataBlockSize_List
                If item > maxLen Then maxLen = item
            Next
            Dim LockedBlocks As Double = maxLen / AACBlockPCMSamples
            Dim MaximumBitRateValue As UInteger

            ' Assigning the Double to UInteger rounds to the nearest integer: a 700-byte block
            ' gives 352800 * 0.68359375 = 241171.875, stored as 241172.
            MaximumBitRateValue = Me.SampleRate * 8 * LockedBlocks

            Return MaximumBitRateValue
        End Get
    End Property
    ''' <summary>
    ''' Fills ChunksOffset with byte offsets relative to the start of AACData: entry 0 is 0, and
    ''' after every 21 blocks a new entry holds the running total. LastChunkSize is the count of
    ''' blocks in the last chunk. For example, 50 blocks give entries 0, blocks 0-20 and blocks
    ''' 0-41, with LastChunkSize 8 and a return of 3.
    ''' </summary>
    Private Function FillChunksOffsetArray(ByRef LastChunkSize As Integer) As Integer
        Dim AACBlockSizeIndex As Integer
        Dim ChunksOffsetIndex As Integer
        Dim ChunkRawBlockCount As Integer

        Dim ChunkDataSizeByte As UInteger
        Dim ChunksOffsetCount As Integer

        ' Preallocates one slot per 1024 frames of duration plus 10; the ReDim Preserve below
        ' trims the array to the entries actually used.
        ChunksOffsetCount = Me.DurationInSamples \ AACBlockPCMSamples + 10
        ReDim Me.ChunksOffset(ChunksOffsetCount)

        AACBlockSizeIndex = 0
        ChunkRawBlockCount = 0
        ChunksOffsetIndex = 0
        ChunkDataSizeByte = 0

        Me.ChunksOffset(ChunksOffsetIndex) = 0
        ChunksOffsetIndex += 1
        Do While AACBlockSizeIndex < Me.AACDataBlockSize_List.Count
            ' A new offset is opened only when a 22nd, 43rd and so on block arrives, so no entry
            ' is ever made for an empty trailing chunk.
            If ChunkRawBlockCount >= RawBlocksPerChunk Then
                Me.ChunksOffset(ChunksOffsetIndex) = ChunkDataSizeByte
                ChunksOffsetIndex += 1
                ChunkRawBlockCount = 0
            End If
            ChunkDataSizeByte += Me.AACDataBlockSize_List(AACBlockSizeIndex)
            ChunkRawBlockCount += 1
            AACBlockSizeIndex += 1
        Loop
        ' Both branches turn the next free slot into the last used index. The Else branch runs
        ' only for an empty list, which gives one entry and LastChunkSize 21.
        If Not ChunkRawBlockCount = 0 Then
            ChunksOffsetIndex -= 1
            LastChunkSize = ChunkRawBlockCount
        Else
            ChunksOffsetIndex -= 1
            LastChunkSize = RawBlocksPerChunk
        End If


        ReDim Preserve Me.ChunksOffset(ChunksOffsetIndex)
        Return ChunksOffsetIndex + 1
    End Function
    Public Function WriteToFile(ByVal FilePath As String) As Boolean



        If Me.AACDataBlockSize_List Is Nothing OrElse Me.AACData Is Nothing Then
            Throw New Exception("MP4Writer.WriteToFile: AAC Data empty")
        End If
        If Me.DurationInSamples = 0 Then
            Throw New Exception("MP4Writer.WriteToFile: Duration is empty")
        End If

        ' The same creation time goes into mvhd, tkhd and mdhd.
        Dim wCreationTime As UInteger = AtomWriter.util.GetUInt32UTCTime
        ' FileMode.Create truncates any existing file at FilePath.
        Dim wFileStream As New System.IO.FileStream(FilePath, IO.FileMode.Create)

        Dim ftyp As New AtomsTypes.ftyp_Atom

        'MOOV ------------------------------------------------------------------------------------
        'moov.mvhd
        Dim moov As New Node
        moov.Name = "moov"
        Dim mvhd As New mvhd_Atom(Me.SampleRate, Me.DurationInSamples, wCreationTime)

        'moov.trak                                                                          [BE_mp4a_ES_Descriptor.bin]
        Dim trak As New Node
        trak.Name = "trak"

        Dim tkhd As New tkhd_Atom(Me.DurationInSamples, wCreationTime)

        'moov.trak.mdia
        Dim mdia As New Node
        mdia.Name = "mdia"
        Dim mdhd As New mdhd_Atom(Me.SampleRate, Me.DurationInSamples, wCreationTime)
        Dim hdlr As New hdlr_Atom

        'moov.trak.mdia.minf
        Dim minf As New Node
        minf.Name = "minf"
        Dim smhd As New smhd_Atom

        'moov.trak.mdia.minf.dinf
        Dim doinf As New Node
        doinf.Name = "dinf"
        Dim dref As New dref_Atom

        'moov.trak.mdia.minf.stbl
        Dim stbl As New Node
        stbl.Name = "stbl"

        Dim stsd As New stsd_Atom(Me.SampleRate)
        Dim esds As New esds_Atom(Me.AverageBitrate)
        ' The peak rate derived from the largest block size is stored as the esds maximum bitrate.
        esds.DataStruct.MaximumBitrate = AtomWriter.util.toUInt32(Me.MaximumBitRate)
        stsd.ChildNodes.Add(esds)


        Dim stts As New stts_Atom(Me.AACDataBlockSize_List.Count, 0)

        'moov.trak.mdia.minf.stbl.stsc                                                 [stbl_mp4a_stsc_01.bin]
        Dim stsc As New stsc_Atom
        Dim LastChunkSize As Integer = 0
        ' Must run before stco takes ChunksOffset below, since this call creates and fills the
        ' array.
        Dim ChunksOffsetCount As Integer = Me.FillChunksOffsetArray(LastChunkSize)
        ' Two-entry stsc table: from chunk 1 each chunk holds 21 blocks, and from the last chunk
        ' on it holds LastChunkSize. For example, 50 blocks give chunks 1-2 with 21 blocks and
        ' chunk 3 with 8; with a single chunk both entries start at 1.
        With stsc
            .DataStruct.FirstChunkStartIndex = 1
            .DataStruct.FirstChunkID = 1
            .DataStruct.FirstSamplesPerChunk = RawBlocksPerChunk
            .DataStruct.LastChunkID = 1
            .DataStruct.LastChunkStartIndex = ChunksOffsetCount
            .DataStruct.LastSamplesPerChunk = LastChunkSize
            .UpdateDataStruct()

        End With
        Dim stsz As New stsz_Atom(Me.AACDataBlockSize_List.Count)  '[stbl_mp4a_stsz_01.bin]
        stsz.BlockSizeArray = Me.AACDataBlockSizeARRAY
        Dim stco As New stco_Atom
        ' stco shares this array, so the offset adjustment made after mdat is written is seen by
        ' stco.
        stco.ChunkOffsetArray = Me.ChunksOffset

        stbl.ChildNodes.Add(stsd)
        stbl.ChildNodes.Add(stts)
        stbl.ChildNodes.Add(stsc)
        stbl.ChildNodes.Add(stsz)
        stbl.ChildNodes.Add(stco)

        doinf.ChildNodes.Add(dref)

        minf.ChildNodes.Add(smhd)
        minf.ChildNodes.Add(doinf)
        minf.ChildNodes.Add(stbl)

        mdia.ChildNodes.Add(mdhd)
        mdia.ChildNodes.Add(hdlr)
        mdia.ChildNodes.Add(minf)

        trak.ChildNodes.Add(tkhd)
        trak.ChildNodes.Add(mdia)

        moov.ChildNodes.Add(mvhd)
        moov.ChildNodes.Add(trak)

        'Calculate Atom Size and convert Data to Byte-Array
        ftyp.ConvertData()
        ' All atoms are converted before anything is written to the stream.
        moov.ConvertData()
        mvhd.ConvertData()
        trak.ConvertData()
        tkhd.ConvertData()
        mdia.ConvertData()
        mdhd.ConvertData()
        hdlr.ConvertData()
        minf.ConvertData()
        smhd.ConvertData()
        doinf.ConvertData()
        dref.ConvertData()
        stbl.ConvertData()
        stsd.ConvertData()
        esds.ConvertData()
        stts.ConvertData()
        stsc.ConvertData()
        stsz.ConvertData()
        stco.ConvertData()
        Me.Tags.ConvertData()


        ' Tags join moov only after moov has been converted, and they are written last, after
        ' stco.
        If Me.Tags.ValidData Then moov.ChildNodes.Add(Me.Tags)  'Tags go into MOOV.UDTA.META.MDIR
        ftyp.WriteToStream(wFileStream)
        moov.WriteToStream(wFileStream)
        mvhd.WriteToStream(wFileStream)
        trak.WriteToStream(wFileStream)
        tkhd.WriteToStream(wFileStream)
        mdia.WriteToStream(wFileStream)
        mdhd.WriteToStream(wFileStream)
        hdlr.WriteToStream(wFileStream)
        minf.WriteToStream(wFileStream)
        smhd.WriteToStream(wFileStream)
        doinf.WriteToStream(wFileStream)
        dref.WriteToStream(wFileStream)
        stbl.WriteToStream(wFileStream)
        stsd.WriteToStream(wFileStream)
        esds.WriteToStream(wFileStream)
        stts.WriteToStream(wFileStream)
        stsc.WriteToStream(wFileStream)
        stsz.WriteToStream(wFileStream)
        stco.WriteToStream(wFileStream)
        If Me.Tags.ValidData Then Me.Tags.WriteToStream(wFileStream)  'Tags go into MOOV.UDTA.META.MDIR


        Dim free As New AtomsTypes.free_Atom(5000)
        free.WriteToStream(wFileStream)
        ' The mdat size counts its 8-byte header (4 bytes of size plus the 4-byte name) in
        ' addition to AACDataSizeBytes of data.
        AtomWriter.util.WriteUInt32ToStream(wFileStream, CType(Me.AACDataSizeBytes + 8, UInteger))
        AtomWriter.util.WriteANSIStringToStream(wFileStream, "mdat")
        ' File position of the first AAC byte, the base that turns relative chunk offsets into
        ' file offsets.
        Dim MDAT_WRITTEN_POS As Integer = wFileStream.Position
        ' Only AACDataSizeBytes bytes are written, so AACData may be longer than the data it
        ' holds.
        wFileStream.Write(Me.AACData, 0, Me.AACDataSizeBytes)

        For c As Integer = 0 To Me.ChunksOffset.Length - 1
            ' For example, with the AAC data starting at 6000, offsets 0 and 9000 become 6000 and
            ' 15000.
            Me.ChunksOffset(c) += MDAT_WRITTEN_POS
        Next

        stco.ConvertData()
        ' stco is converted again with the absolute offsets and written over its first copy; its
        ' entry count is the same as in the first write.
        wFileStream.Position = stco.WrittenAtByte
        stco.WriteToStream(wFileStream)

        wFileStream.Close()

    End Function


End Class
