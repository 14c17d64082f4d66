''' <summary>
''' Checks FileDossier.AVI.viewAVI by writing small AVI files byte by byte to temp files and
''' matching pieces of its text report. WriteAvi turns a list of strings and numbers into bytes, and
''' Sample lays out one complete file whose main header flags, audio format tag and audio chunk size
''' a test can vary. Fragments are joined with vbNewLine and matched with Contains, so changing a
''' label's padding or the report's line order breaks them.
''' </summary>
Public Class AVITests

    ''' <summary>
    ''' Writes a small AVI: each String as its ASCII codes, each Integer or Short little-endian.
    ''' </summary>
    Friend Shared Function WriteAvi(parts As IEnumerable(Of Object)) As String
        Dim file = Path.GetTempFileName()
        Using w As New BinaryWriter(IO.File.Create(file))
            For Each part In parts
                ' Strings go through ASCII.GetBytes, so no length prefix is written as
                ' BinaryWriter.Write(String) would add one. Other parts bind to a Write overload
                ' by runtime type: an Integer writes 4 bytes and a Short (S suffix) 2, both
                ' little-endian.
                If TypeOf part Is String Then w.Write(Text.Encoding.ASCII.GetBytes(part)) Else w.Write(part)
            Next
        End Using
        Return file
    End Function

    ''' <summary>
    ''' A whole file: the main header, a vids and an auds stream, JUNK, movi and idx1. The RIFF and
    ''' LIST sizes, which viewAVI only shows, are left 0. The audio chunk's data is padded to an
    ''' even length.
    ''' </summary>
    Friend Shared Function Sample(Optional flags As Integer = &H110, Optional audioTag As Short = 1, Optional audioSize As Integer = 2) As Object()
        ' Declared sizes match what follows: avih 56 is 14 Integers, and the strf sizes are 40 and
        ' 16 bytes. The idx1 size 32 is two 16-byte entries of id, flags, offset and size. With
        ' audioSize 3 the movi string gets 3 + (3 And 1) = 4 bytes, which adds the pad byte.
        Return {"RIFF", 0, "AVI ",
            "LIST", 0, "hdrl", "avih", 56, 33333, 0, 0, flags, 2, 0, 2, 0, 320, 240, 1001, 30000, 0, 2,
            "LIST", 0, "strl", "strh", 56, "vids", "MJPG", 0, 0S, 0S, 0, 1001, 30000, 0, 2, 0, -1, 0, 0S, 0S, 320S, 240S,
            "strf", 40, 40, 320, 240, 1S, 24S, "MJPG", 0, 0, 0, 0, 0,
            "LIST", 0, "strl", "strh", 56, "auds", 0, 0, 0S, 0S, 0, 1, 44100, 0, 2, 0, -1, 4, 0S, 0S, 0S, 0S,
            "strf", 16, audioTag, 2S, 44100, 176400, 4S, 16S, "JUNK", 8, 0, 0,
            "JUNK", 4, 0,
            "LIST", 0, "movi", "00dc", 4, "abcd", "01wb", audioSize, New String("x"c, audioSize + (audioSize And 1)),
            "idx1", 32, "00dc", &H10, 4, 4, "01wb", 0, 16, audioSize}
    End Function

    <Fact>
    Public Sub ViewAVI_WalksHeaderStreamsChunksAndIndex()
        Dim report = FileDossier.AVI.viewAVI(WriteAvi(Sample()))
        Assert.Contains("Flags: HasIndex" & vbNewLine & "       IsInterleaved" & vbNewLine & "Total Frames", report)
        Assert.Contains("Handler           : MJPG", report)
        Assert.Contains("Bitmap Size        : 320 x 240" & vbNewLine & "Planes             : 1" & vbNewLine & "Color Palette      : 24-bit" & vbNewLine & "Compression        : MJPG", report)
        Assert.Contains("Channels           : 2" & vbNewLine & "Samples p/s        : 44100", report)
        Assert.Contains("JUNK Data Size : 4", report)
        Assert.Contains("Stream : DIB Compressed 00" & vbNewLine & "Chunk Data Size : 4", report)
        Assert.Contains("Stream : Audio 01" & vbNewLine & "Chunk Data Size : 2", report)
        Assert.Contains("Stream : Compressed Video 00" & vbNewLine & "         Flags : Key Frame" & vbNewLine & "        Offset : 4", report)
        Assert.Contains("Stream : Audio 01" & vbNewLine & "         Flags : unknown" & vbNewLine & "        Offset : 16", report)
    End Sub

    <Fact>
    Public Sub ViewAVI_OddSizedChunk_SkipsThePadByteAfterIt()
        Dim report = FileDossier.AVI.viewAVI(WriteAvi(Sample(audioSize:=3)))
        Assert.Contains("Chunk Data Size : 3" & vbNewLine & vbNewLine & vbNewLine & "Index 1", report)
        Assert.Contains("Stream : Audio 01" & vbNewLine & "         Flags : unknown", report)
    End Sub

    <Fact>
    Public Sub ViewAVI_NoMainHeaderFlags_ShowsNone()
        Assert.Contains("Flags: none" & vbNewLine & "Total Frames", FileDossier.AVI.viewAVI(WriteAvi(Sample(flags:=0))))
    End Sub

    <Fact>
    Public Sub ViewAVI_AudioTagOtherThan0Or1_GivesUnknownAviAlone()
        Assert.Equal("unknown AVI" & vbNewLine, FileDossier.AVI.viewAVI(WriteAvi(Sample(audioTag:=2))))
    End Sub

    <Fact>
    Public Sub ViewAVI_FileCutShortInsideAChunk_Throws()
        ' The first 20 parts stop after 12 of avih's 14 Integers, so the chunk declares 56 bytes
        ' but only 48 follow, and reading runs off the end.
        Dim file = WriteAvi(Sample().Take(20))
        Assert.Throws(Of EndOfStreamException)(Function() FileDossier.AVI.viewAVI(file))
    End Sub
End Class
