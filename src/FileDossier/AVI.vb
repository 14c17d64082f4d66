' Builds a readable text report of an AVI file's structure by walking its RIFF chunks in file
' order with a single BinaryReader. viewAVI reads the 12-byte RIFF header. It then loops over
' top-level four-character codes, dispatching on the LIST types hdrl, strl, movi and "rec " and on
' JUNK and idx1, and appends labelled lines to one growing string. GetLocalString supplies every
' four-character code. The private structures only hold values between a read and its formatting;
' the stream type read from strh is the value that later decoding of the strf chunk depends on.
Imports System.IO

Namespace FileDossier
''' <summary>
''' Groups the two public functions with the record structures they fill; nothing is kept between
''' calls, because every structure is a local of viewAVI.
''' </summary>
Module AVI


    ''' <summary>
    ''' Filled by three reads in field order: a 4-byte code, a 32-bit little-endian size and a
    ''' 4-byte form type.
    ''' </summary>
    Private Structure RIFF_Header          ' a RIFF header is the first 12 bytes of every AVI
        Friend fcc As String
        Friend dataSize As Integer
        Friend fileType As String
    End Structure

    ''' <summary>
    ''' Reused for both LIST and JUNK entries; dataSize is read after the code, and fileType is read
    ''' only for LIST.
    ''' </summary>
    Private Structure LIST_Header            ' lists and chunk are sized the same
        Friend dataSize As Integer
        Friend fileType As String
    End Structure

    ''' <summary>
    ''' Filled from an avih chunk: cb takes the chunk size and the other fourteen fields are read in
    ''' declaration order, 56 bytes in all.
    ''' </summary>
    Private Structure AVI_Main_Header          ' there is one of these per AVI
        Friend cb As Integer
        Friend dwMicroSecPerFrame As Integer
        Friend dwMaxBytesPerSec As Integer
        Friend dwPaddingGranularity As Integer
        Friend dwFlags As Integer
        Friend dwTotalFrames As Integer
        Friend dwInitialFrames As Integer
        Friend dwStreams As Integer
        Friend dwSuggestedBufferSize As Integer
        Friend dwWidth As Integer
        Friend dwHeight As Integer
        Friend dwScale As Integer
        Friend dwRate As Integer
        Friend dwStart As Integer
        Friend dwLength As Integer
    End Structure

    ''' <summary>
    ''' Filled from a strh chunk in declaration order; after cb the reads take 56 bytes: two codes,
    ''' one flag word, two Int16 values, eight Int32 values and the four Int16 rectangle sides.
    ''' </summary>
    Private Structure AVI_Stream_Header        ' one per stream
        Friend cb As Integer
        Friend dataType As String
        Friend fccHandler As String
        Friend dwFlags As Integer
        Friend wPriority As Short
        Friend wLanguage As Short
        Friend dwInitialFrames As Integer
        Friend dwScale As Integer
        Friend dwRate As Integer
        Friend dwStart As Integer
        Friend dwLength As Integer
        Friend dwSuggestedBufferSize As Integer
        Friend dwQuality As Integer
        Friend dwSampleSize As Integer
        Friend rcFrame As Frame_Rectangle
    End Structure

    ''' <summary>
    ''' Four Int16 sides read left, top, right, bottom, 8 bytes together.
    ''' </summary>
    Private Structure Frame_Rectangle
        Friend left As Short
        Friend top As Short
        Friend right As Short
        Friend bottom As Short
    End Structure

    ''' <summary>
    ''' Only the first 20 bytes of a video strf body are read into it; the rest of the chunk is
    ''' skipped using cb.
    ''' </summary>
    Private Structure AVI_StreamFormat_DDB_Header ' This comes from the BitMapHeader Structure
        Friend cb As Integer
        Friend HeaderSize As UInteger
        Friend Width As Integer                     'used by DDB & audio                   
        Friend Height As Integer                    'not used by audio              
        Friend Planes As UShort                'is 1 byte for DDB, not used by audio
        Friend BitCount As UShort              'is 1 byte for DDB, not used by audio
        Friend Compression As String     'not used by audio
    End Structure

    ''' <summary>
    ''' Filled from an audio strf body: the six standard fields take 16 bytes, and chunk, cSize,
    ''' unknown1 and unknown2 take the next 16 bytes as they lie.
    ''' </summary>
    Private Structure WAVEFORMATEX
        Friend wFormatTag As Short                 '  format type    
        Friend nChannels As Short                 '  number of channels (i.e. mono, stereo...)
        Friend nSamplesPerSec As Integer             '  sample rate
        Friend nAvgBytesPerSec As Integer            '  for buffer estimation
        Friend nBlockAlign As Short               '  block size of data
        Friend wBitsPerSample As Short
        Friend chunk As String
        Friend cSize As Integer
        Friend unknown1 As Integer
        Friend unknown2 As Integer
    End Structure

    ''' <summary>
    ''' Holds one 16-byte idx1 entry at a time; cb is set once from the idx1 chunk size and is only
    ''' reported.
    ''' </summary>
    Private Structure AVI_OldIndex             ' there is one AVI_OldIndex_Header per frame
        Friend cb As Integer
        Friend dwChunkId As String
        Friend dwFlags As Integer
        Friend dwOffset As Integer
        Friend dwSize As Integer
    End Structure


    ''' <summary>
    ''' Reads length bytes and decodes them with the system default encoding; every call passes 4.
    ''' Bytes that a short read at the end of the stream leaves unfilled stay zero and decode as NUL
    ''' characters, so such a code matches none of the comparisons in viewAVI.
    ''' </summary>
    Public Function GetLocalString(tReader As BinaryReader, length As Integer) As String
        Dim t1(length - 1) As Byte
        tReader.Read(t1, 0, length)
        Return Text.Encoding.Default.GetString(t1)
    End Function

    ''' <summary>
    ''' Returns the report as one string. The file is read forward from the start, apart from the
    ''' seeks noted below. The loop ends at end of stream, after the idx1 index, at any unrecognised
    ''' top-level code, or when an audio format tag above 1 replaces the report with "unknown AVI".
    ''' </summary>
    Public Function viewAVI(fileName As String) As String
        Dim RIFF As New RIFF_Header
        Dim LISTH As New LIST_Header
        Dim AVI_Main As New AVI_Main_Header
        Dim AVI_Stream As New AVI_Stream_Header
        Dim AVI_Stream_Format As New AVI_StreamFormat_DDB_Header
        Dim Audio_Stream_Format As New WAVEFORMATEX
        Dim AVI_Old_Index As New AVI_OldIndex
        Dim t As String, t1 As String
        Dim List_Type As String = Space(4)
        Dim Chunk_ID As String = Space(4)
        Dim fst As BinaryReader
        Dim tt As Double, Total As String
        Dim k As Integer
        Dim j As Integer


        ' Opened read-only and shared for reading. Exceptions from the reads propagate out of
        ' viewAVI once the file is closed.
        fst = New BinaryReader(File.Open(fileName, FileMode.Open, FileAccess.Read, FileShare.Read), System.Text.Encoding.Default)
        Try

            ' Title line; every later section is appended after it.
            Total = "Audio Video Interleave"
            ' Stays empty until a strh chunk is read, so a strf chunk met before any strh matches
            ' neither "vids" nor "auds".
            AVI_Stream.dataType = ""
            ' The RIFF code and form type are reported as read; parsing continues whatever they
            ' contain.
            RIFF.fcc = GetLocalString(fst, 4)
            RIFF.dataSize = fst.ReadInt32()
            RIFF.fileType = GetLocalString(fst, 4)

            Total = Total & vbNewLine & vbNewLine & "RIFF code      : " & RIFF.fcc & vbNewLine
            Total = Total & "File Data Size : " & RIFF.dataSize.ToString & vbNewLine
            Total = Total & "File Type      : " & RIFF.fileType

            Do While True
                ' Only exact equality with the length ends the walk here; otherwise each pass
                ' starts by reading a four-character code.
                If fst.BaseStream.Position() <> fst.BaseStream.Length() Then
                    List_Type = GetLocalString(fst, 4)
                    ' A LIST entry is a code, a size and a four-character type, 12 bytes before
                    ' its contents.
                    If List_Type = "LIST" Then
                        ' The LIST size is only reported, never used to skip the list, so lists
                        ' nested inside hdrl and movi are reached by later passes of this same
                        ' loop as the reads move forward.
                        LISTH.dataSize = fst.ReadInt32()
                        Total = Total & vbNewLine & vbNewLine & "LIST Data Size : " & LISTH.dataSize.ToString & vbNewLine
                        LISTH.fileType = GetLocalString(fst, 4)
                        Total = Total & "LIST Type      : " & LISTH.fileType & vbNewLine
                        If LISTH.fileType = "hdrl" Then
                            ' Only the first chunk inside hdrl is examined; if it is not avih
                            ' nothing more is read here, and the next pass reads the following
                            ' four bytes as a code.
                            Chunk_ID = GetLocalString(fst, 4)
                            Total = Total & "     CHUNK     : " & Chunk_ID & vbNewLine
                            If Chunk_ID = "avih" Then
                                ' Position is not adjusted by cb, so the next code is read
                                ' straight after these 15 Int32 values, 60 bytes past the chunk
                                ' code.
                                AVI_Main.cb = fst.ReadInt32()
                                AVI_Main.dwMicroSecPerFrame = fst.ReadInt32()
                                AVI_Main.dwMaxBytesPerSec = fst.ReadInt32()
                                AVI_Main.dwPaddingGranularity = fst.ReadInt32()
                                AVI_Main.dwFlags = fst.ReadInt32()
                                AVI_Main.dwTotalFrames = fst.ReadInt32()
                                AVI_Main.dwInitialFrames = fst.ReadInt32()
                                AVI_Main.dwStreams = fst.ReadInt32()
                                AVI_Main.dwSuggestedBufferSize = fst.ReadInt32()
                                AVI_Main.dwWidth = fst.ReadInt32()
                                AVI_Main.dwHeight = fst.ReadInt32()
                                AVI_Main.dwScale = fst.ReadInt32()
                                AVI_Main.dwRate = fst.ReadInt32()
                                AVI_Main.dwStart = fst.ReadInt32()
                                AVI_Main.dwLength = fst.ReadInt32()
                                Total = Total & vbNewLine & "Header Size       : " & AVI_Main.cb.ToString
                                Total = Total & vbNewLine & "Micro Seconds p/f : " & AVI_Main.dwMicroSecPerFrame.ToString 'Frame_Time_Per_Frame_in_Microseconds
                                Total = Total & vbNewLine & "Max Bytes p/s     : " & AVI_Main.dwMaxBytesPerSec.ToString
                                Total = Total & vbNewLine & "Padding           : " & AVI_Main.dwPaddingGranularity.ToString("X8")
                                ' Convert.ToString in base 2 drops leading zeros, so padding to 32
                                ' characters fixes the layout: the character at 1-based position p
                                ' is bit 32 - p. Thus positions 28, 27, 24, 21, 16 and 15 test
                                ' &H10, &H20, &H100, &H800, &H10000 and &H20000. A negative flag
                                ' word already yields all 32 bits in two's complement.
                                t = Convert.ToString(AVI_Main.dwFlags, 2).PadLeft(32, "0")
                                t1 = ""
                                If Mid(t, 28, 1) = "1" Then t1 = t1 & "       HasIndex" & vbNewLine 'HasIndex
                                If Mid(t, 27, 1) = "1" Then t1 = t1 & "       MustUseIndex" & vbNewLine 'MustUseIndex
                                If Mid(t, 24, 1) = "1" Then t1 = t1 & "       IsInterleaved" & vbNewLine 'IsInterleaved
                                If Mid(t, 21, 1) = "1" Then t1 = t1 & "       TrustCkType" & vbNewLine 'TrustCkType
                                If Mid(t, 16, 1) = "1" Then t1 = t1 & "       WasCaptureFile" & vbNewLine 'WasCaptureFile
                                If Mid(t, 15, 1) = "1" Then t1 = t1 & "       Copyrighted" & vbNewLine 'Copyrighted
                                ' Each matched name is stored as seven spaces, the name and a
                                ' two-character newline. For flags &H110, "       HasIndex"
                                ' newline "       IsInterleaved" newline becomes "HasIndex"
                                ' newline "       IsInterleaved": the last newline and the first
                                ' indent are cut, and later names keep their indent under the
                                ' label.
                                If t1 = "" Then
                                    t1 = "none"
                                Else
                                    t1 = Left(t1, Len(t1) - 2)
                                    t1 = Right(t1, Len(t1) - 7)
                                End If
                                Total = Total & vbNewLine & "Flags: " & t1
                                Total = Total & vbNewLine & "Total Frames      : " & AVI_Main.dwTotalFrames.ToString
                                Total = Total & vbNewLine & "Initial Frames    : " & AVI_Main.dwInitialFrames.ToString
                                Total = Total & vbNewLine & "Streams           : " & AVI_Main.dwStreams.ToString
                                Total = Total & vbNewLine & "Buffer Size       : " & AVI_Main.dwSuggestedBufferSize.ToString
                                Total = Total & vbNewLine & "Width             : " & AVI_Main.dwWidth.ToString
                                Total = Total & vbNewLine & "Height            : " & AVI_Main.dwHeight.ToString

                                Total = Total & vbNewLine & "Scale             : " & AVI_Main.dwScale.ToString
                                Total = Total & vbNewLine & "Rate              : " & AVI_Main.dwRate.ToString
                                ' Dividing two Integers with / gives a Double, so rate 30000 over
                                ' scale 1001 gives about 29.97; a scale of 0 yields infinity or
                                ' NaN rather than an exception.
                                tt = AVI_Main.dwRate / AVI_Main.dwScale
                                Total = Total & vbNewLine & "Time Scale        : " & tt.ToString

                                Total = Total & vbNewLine & "Start             : " & AVI_Main.dwStart.ToString
                                Total = Total & vbNewLine & "Length            : " & AVI_Main.dwLength.ToString
                            End If
                        ElseIf LISTH.fileType = "strl" Then
                            ' Same single-chunk check as for hdrl; a strl whose first chunk is not
                            ' strh still goes on to look for strf.
                            Chunk_ID = GetLocalString(fst, 4)
                            Total = Total & "     CHUNK     : " & Chunk_ID & vbNewLine
                            If Chunk_ID = "strh" Then
                                AVI_Stream.cb = fst.ReadInt32()
                                Total = Total & vbNewLine & "Header Size       : " & AVI_Stream.cb.ToString
                                AVI_Stream.dataType = Space(4)
                                AVI_Stream.dataType = GetLocalString(fst, 4)
                                Total = Total & vbNewLine & "Data Type         : " & AVI_Stream.dataType
                                AVI_Stream.fccHandler = Space(4)
                                AVI_Stream.fccHandler = GetLocalString(fst, 4)
                                ' NUL characters in the handler are shown as spaces, so an
                                ' all-zero handler prints as four blanks.
                                For j = 1 To 4
                                    If Mid(AVI_Stream.fccHandler, j, 1) = Chr(0) Then Mid(AVI_Stream.fccHandler, j, 1) = " "
                                Next
                                Total = Total & vbNewLine & "Handler           : " & AVI_Stream.fccHandler
                                AVI_Stream.dwFlags = fst.ReadInt32()
                                ' Same bit-position rule as the main header: position 32 is &H1
                                ' and position 16 is &H10000.
                                t = Convert.ToString(AVI_Stream.dwFlags, 2).PadLeft(32, "0")
                                t1 = ""
                                If Mid(t, 32, 1) = "1" Then t1 = t1 & "       Disabled" & vbNewLine 'Disabled
                                If Mid(t, 16, 1) = "1" Then t1 = t1 & "       VideoPalChanges" & vbNewLine 'VideoPalChanges
                                ' Trimmed exactly as for the main header flags.
                                If t1 = "" Then
                                    t1 = "none"
                                Else
                                    t1 = Left(t1, Len(t1) - 2)
                                    t1 = Right(t1, Len(t1) - 7)
                                End If
                                Total = Total & vbNewLine & "Flags: " & t1
                                ' These reads continue directly after the flag word; no field is
                                ' located by offset, so their order must match the file layout.
                                AVI_Stream.wPriority = fst.ReadInt16()
                                AVI_Stream.wLanguage = fst.ReadInt16()
                                AVI_Stream.dwInitialFrames = fst.ReadInt32()
                                AVI_Stream.dwScale = fst.ReadInt32()
                                AVI_Stream.dwRate = fst.ReadInt32()
                                AVI_Stream.dwStart = fst.ReadInt32()
                                AVI_Stream.dwLength = fst.ReadInt32()
                                AVI_Stream.dwSuggestedBufferSize = fst.ReadInt32()
                                AVI_Stream.dwQuality = fst.ReadInt32()
                                AVI_Stream.dwSampleSize = fst.ReadInt32()
                                AVI_Stream.rcFrame.left = fst.ReadInt16()
                                AVI_Stream.rcFrame.top = fst.ReadInt16()
                                AVI_Stream.rcFrame.right = fst.ReadInt16()
                                AVI_Stream.rcFrame.bottom = fst.ReadInt16()
                                Total = Total & vbNewLine & "Priority          : " & AVI_Stream.wPriority.ToString
                                Total = Total & vbNewLine & "Language          : " & AVI_Stream.wLanguage.ToString
                                Total = Total & vbNewLine & "Initial Frames    : " & AVI_Stream.dwInitialFrames.ToString
                                Total = Total & vbNewLine & "Scale             : " & AVI_Stream.dwScale.ToString
                                Total = Total & vbNewLine & "Rate              : " & AVI_Stream.dwRate.ToString
                                ' Samples per second as rate over scale; 44100 over 1 gives 44100.
                                tt = AVI_Stream.dwRate / AVI_Stream.dwScale : Total = Total & vbNewLine & "Samples p/s       : " & tt.ToString
                                Total = Total & vbNewLine & "Start             : " & AVI_Stream.dwStart.ToString
                                Total = Total & vbNewLine & "Length            : " & AVI_Stream.dwLength.ToString
                                ' Length in rate/scale units divided by units per second gives
                                ' seconds: 900 at 30 over 1 prints 30.00, with "N2" fixing two
                                ' decimals.
                                tt = AVI_Stream.dwLength / (AVI_Stream.dwRate / AVI_Stream.dwScale) : Total = Total & vbNewLine & "Duration          : " & tt.ToString("N2")
                                Total = Total & vbNewLine & "Buffer Size       : " & AVI_Stream.dwSuggestedBufferSize.ToString
                                Total = Total & vbNewLine & "Quality           : " & AVI_Stream.dwQuality.ToString
                                Total = Total & vbNewLine & "Sample Size       : " & AVI_Stream.dwSampleSize.ToString
                                Total = Total & vbNewLine & "Left              : " & AVI_Stream.rcFrame.left.ToString
                                Total = Total & vbNewLine & "Top               : " & AVI_Stream.rcFrame.top.ToString
                                Total = Total & vbNewLine & "Right             : " & AVI_Stream.rcFrame.right.ToString
                                Total = Total & vbNewLine & "Bottom            : " & AVI_Stream.rcFrame.bottom.ToString


                            End If
                            ' Read immediately after the 56 strh bytes; the position is not taken
                            ' from the strh size.
                            Chunk_ID = GetLocalString(fst, 4)
                            If Chunk_ID = "strf" Then
                                Total = Total & vbNewLine & vbNewLine & "     CHUNK     : " & Chunk_ID & vbNewLine
                                AVI_Stream_Format.cb = fst.ReadInt32()
                                Total = Total & vbNewLine & "Header Size        : " & AVI_Stream_Format.cb.ToString
                                ' End of the strf body, used to skip what is not read: at position
                                ' 200 with cb 40 it is 240.
                                Dim startposition As Integer = fst.BaseStream.Position + AVI_Stream_Format.cb  ' add the current position to the size. 
                                ' The stream type from the most recent strh decides how this body
                                ' is decoded.
                                If AVI_Stream.dataType = "vids" Then
                                    ' The 20 bytes read cover header size, width, height, planes,
                                    ' bit count and the compression code.
                                    AVI_Stream_Format.HeaderSize = fst.ReadInt32()
                                    AVI_Stream_Format.Width = fst.ReadInt32()
                                    AVI_Stream_Format.Height = fst.ReadInt32()
                                    AVI_Stream_Format.Planes = fst.ReadUInt16()
                                    AVI_Stream_Format.BitCount = fst.ReadUInt16()
                                    AVI_Stream_Format.Compression = Space(4)
                                    AVI_Stream_Format.Compression = GetLocalString(fst, 4)
                                    Total = Total & vbNewLine & "Bitmap Header Size : " & AVI_Stream_Format.HeaderSize.ToString
                                    Total = Total & vbNewLine & "Bitmap Size        : " & AVI_Stream_Format.Width.ToString & " x " & AVI_Stream_Format.Height.ToString
                                    Total = Total & vbNewLine & "Planes             : " & AVI_Stream_Format.Planes.ToString
                                    Dim palette As String = "unknown"
                                    Dim Depth As Integer = 0
                                    ' Maps bit depth to a label: 1, 4 and 8 give Mono, 16 and 256
                                    ' colours; 16, 24 and 32 give n-bit labels; any other value
                                    ' stays "unknown".
                                    Select Case AVI_Stream_Format.BitCount
                                        Case 1
                                            palette = "Mono"
                                        Case 4
                                            palette = "16"
                                            Depth = 16
                                        Case 8
                                            palette = "256"
                                            Depth = 256
                                        Case 16
                                            palette = "16-bit"
                                        Case 24
                                            palette = "24-bit"
                                        Case 32
                                            palette = "32-bit"
                                    End Select
                                    Total = Total & vbNewLine & "Color Palette      : " & palette
                                    Total = Total & vbNewLine & "Compression        : " & AVI_Stream_Format.Compression
                                    ' Jumps past the unread part of the bitmap header: with cb 40,
                                    ' the 20 bytes read leave 20 skipped.
                                    fst.BaseStream.Position = startposition
                                ElseIf AVI_Stream.dataType = "auds" Then
                                    ' Read in WAVEFORMATEX order, starting right after the strf
                                    ' size.
                                    Audio_Stream_Format.wFormatTag = fst.ReadInt16()
                                    Audio_Stream_Format.nChannels = fst.ReadInt16()
                                    Audio_Stream_Format.nSamplesPerSec = fst.ReadInt32()
                                    Audio_Stream_Format.nAvgBytesPerSec = fst.ReadInt32()
                                    Audio_Stream_Format.nBlockAlign = fst.ReadInt16()
                                    Audio_Stream_Format.wBitsPerSample = fst.ReadInt16()

                                    Audio_Stream_Format.chunk = Space(4)
                                    ' Read straight after the 16 format bytes, whatever cb says.
                                    Audio_Stream_Format.chunk = GetLocalString(fst, 4)
                                    Audio_Stream_Format.cSize = fst.ReadInt32()
                                    Audio_Stream_Format.unknown1 = fst.ReadInt32()
                                    Audio_Stream_Format.unknown2 = fst.ReadInt32()

                                    ' This constant is the Wave Format label printed for every
                                    ' accepted tag.
                                    t1 = "unknown"
                                    ' Tags 0 and 1, and any negative Short, are reported; any
                                    ' other tag, such as 85, takes the Case Else branch.
                                    Select Case Audio_Stream_Format.wFormatTag
                                        Case Is <= 1
                                            Total = Total & vbNewLine & "Wave Format        : " & t1
                                            Total = Total & vbNewLine & "Channels           : " & Audio_Stream_Format.nChannels.ToString
                                            Total = Total & vbNewLine & "Samples p/s        : " & Audio_Stream_Format.nSamplesPerSec.ToString
                                            Total = Total & vbNewLine & "Average Bytes p/s  : " & Audio_Stream_Format.nAvgBytesPerSec.ToString
                                            Total = Total & vbNewLine & "Block Align        : " & Audio_Stream_Format.nBlockAlign.ToString
                                            Total = Total & vbNewLine & "Bits p/s           : " & Audio_Stream_Format.wBitsPerSample.ToString
                                            Total = Total & vbNewLine & "Chunk              : " & Audio_Stream_Format.chunk
                                            Total = Total & vbNewLine & "Chunk Size         : " & Audio_Stream_Format.cSize.ToString
                                            Total = Total & vbNewLine & "unknown            : " & Audio_Stream_Format.unknown1.ToString
                                            Total = Total & vbNewLine & "unknown            : " & Audio_Stream_Format.unknown2.ToString
                                        Case Else
                                            ' Discards everything gathered so far and ends the
                                            ' outer loop, so the caller gets only this text and a
                                            ' newline.
                                            Total = "unknown AVI"
                                            Exit Do
                                    End Select
                                End If
                            End If
                        ElseIf LISTH.fileType = "movi" Then
                            ' Walks the chunks of movi one after another until a code of idx1 or
                            ' LIST, which belong to the outer loop.
                            Do While True
                                Chunk_ID = GetLocalString(fst, 4)
                                If Chunk_ID = "idx1" Or Chunk_ID = "LIST" Then Exit Do
                                Total = Total & "     CHUNK     : " & Chunk_ID & vbNewLine
                                t = ""
                                ' The last two characters give the chunk kind and the first two
                                ' the stream number: "00dc" prints as "DIB Compressed 00", "01wb"
                                ' as "Audio 01".
                                Select Case Right(Chunk_ID, 2)
                                    Case "wb"
                                        t = "Audio"
                                    Case "db"
                                        t = "DIB"
                                    Case "dc"
                                        t = "DIB Compressed"
                                    Case Else
                                        t = "unknown"
                                End Select
                                Total = Total & "        Stream : " & t & " " & Left(Chunk_ID, 2) & vbNewLine

                                ' Chunk size; the skip below adds k And 1, so a size of 5 moves 6
                                ' bytes and a size of 8 moves 8.
                                k = fst.ReadInt32()
                                Total = Total & "Chunk Data Size : " & k.ToString & vbNewLine
                                fst.BaseStream.Position += k + (k And 1) ' Odd-sized data is followed by one pad byte
                            Loop
                            ' Steps back over the idx1 or LIST code just read, so the next outer
                            ' pass reads it again and dispatches on it.
                            fst.BaseStream.Position -= 4
                        ElseIf LISTH.fileType = "rec " Then
                            ' Only the first chunk of the record is reported and skipped; the
                            ' outer loop then reads the next four bytes as a top-level code.
                            Chunk_ID = GetLocalString(fst, 4)
                            t = ""
                            Select Case Right(Chunk_ID, 2)
                                Case "wb"
                                    t = "Audio"
                                Case "dc"
                                    t = "Compressed Video"
                                Case Else
                                    t = "unknown"
                            End Select
                            Total = Total & "        Stream : " & t & " " & Left(Chunk_ID, 2) & vbNewLine
                            k = fst.ReadInt32()
                            Total = Total & "     Data Size : " & k.ToString
                            fst.BaseStream.Position += k + (k And 1)
                        End If
                    ElseIf List_Type = "JUNK" Then
                        ' JUNK contents are not read; only the size is reported.
                        Total &= vbNewLine & vbNewLine & "JUNK" & vbNewLine
                        ' The JUNK size is skipped as read, with no pad-byte rounding.
                        LISTH.dataSize = fst.ReadInt32()
                        Total = Total & "JUNK Data Size : " & LISTH.dataSize.ToString & vbNewLine
                        fst.BaseStream.Position += LISTH.dataSize
                    ElseIf List_Type = "idx1" Then
                        Total &= vbNewLine & vbNewLine & "Index 1" & vbNewLine
                        AVI_Old_Index.dwChunkId = Space(4)
                        ' The idx1 size is only reported; entries are read until the end of the
                        ' stream rather than counted from it.
                        AVI_Old_Index.cb = fst.ReadInt32()
                        Total = Total & "     Data Size : " & AVI_Old_Index.cb.ToString & vbNewLine & vbNewLine
                        Do While True
                            If fst.BaseStream.Position < fst.BaseStream.Length Then
                                ' Each entry is 16 bytes: code, flags, offset and size.
                                AVI_Old_Index.dwChunkId = GetLocalString(fst, 4)
                                t = ""
                                ' "rec " ends in "c " and maps to Record; the stream number is
                                ' left out for it below.
                                Select Case Right(AVI_Old_Index.dwChunkId, 2)
                                    Case "wb"
                                        t = "Audio"
                                    Case "dc"
                                        t = "Compressed Video"
                                    Case "c "
                                        t = "Record"
                                    Case "db"
                                        t = "DIB"
                                    Case Else
                                        ' A code ending in a space, other than "rec ", ends the
                                        ' index; other unknown codes are still listed with an
                                        ' empty type.
                                        If Right(AVI_Old_Index.dwChunkId, 1) = " " Then Exit Do
                                End Select
                                ' Printed before the flags, so each entry forms one block: type
                                ' and stream number, then flags, offset and size lines.
                                Total = Total & "        Stream : " & t
                                If t <> "Record" Then Total = Total & " " & Left(AVI_Old_Index.dwChunkId, 2)

                                AVI_Old_Index.dwFlags = fst.ReadInt32()
                                ' Uses the same position rule: positions 28, 32 and 24 test &H10, &H1
                                ' and &H100.
                                t = Convert.ToString(AVI_Old_Index.dwFlags, 2).PadLeft(32, "0")
                                t1 = "" 'Displays only if is Keyframe, Rec List, or No Timing
                                If Mid(t, 28, 1) = "1" Then t1 = t1 & "       Key Frame" & vbNewLine 'Valid Keyframe
                                If Mid(t, 32, 1) = "1" Then t1 = t1 & "       Rec List" & vbNewLine 'Rec List
                                If Mid(t, 24, 1) = "1" Then t1 = t1 & "       No Timing" & vbNewLine 'No Timing
                                ' An empty result becomes "unknown" with the same indent and
                                ' newline, so the two trims below always have text to cut.
                                If t1 = "" Then t1 = "       unknown" & vbNewLine
                                t1 = Left(t1, Len(t1) - 2)
                                t1 = Right(t1, Len(t1) - 7)
                                Total = Total & vbNewLine & "         Flags : " & t1
                                AVI_Old_Index.dwOffset = fst.ReadInt32()
                                Total = Total & vbNewLine & "        Offset : " & AVI_Old_Index.dwOffset.ToString
                                AVI_Old_Index.dwSize = fst.ReadInt32()
                                Total = Total & vbNewLine & "          Size : " & AVI_Old_Index.dwSize.ToString & vbNewLine
                            Else
                                Exit Do
                            End If
                        Loop
                        ' Parsing stops after the index, so anything following it in the file is
                        ' not reported.
                        Exit Do
                    Else
                        ' Any other top-level code ends the walk, and the report gathered so far
                        ' is returned.
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            Loop
        Finally
            ' Closing the reader also closes the file stream it wraps, both on success and on
            ' exception.
            fst.Close()
        End Try
        ' A trailing newline is appended in every case, including the "unknown AVI" result.
        Return Total & vbNewLine

    End Function


End Module
End Namespace
