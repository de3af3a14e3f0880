Imports System.IO

''' <summary>
''' The local snapshot readers on a snapshot file written here in the layout they read: header,
''' group records, then a rate with its block, 240-byte tag entries and the samples, newest first.
''' </summary>
Public Class SnapshotJobTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder, which Dispose removes with everything in it.
    ''' </summary>
    Private ReadOnly sDirectory As String = Path.Combine(Path.GetTempPath(), "snapshots-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' This is the time of the newest sample. The file's start time is five seconds earlier,
    ''' spanning six one-second samples.
    ''' </summary>
    Private ReadOnly dLast As New Date(2024, 3, 1, 8, 30, 0)

    Public Sub New()
        Directory.CreateDirectory(sDirectory)
        ' This is the byte offset where the samples start: a 224-byte header, two 180-byte group
        ' records, 16 bytes for the rate, a 56-byte block and three 240-byte tag entries, 1376
        ' bytes in all.
        Dim lData As Long = 224 + 2 * 180 + 16 + 56 + 3 * 240
        Using oWriter As New BinaryWriter(File.Create(Path.Combine(sDirectory, "LINE.SNP")))
            ' Fixed writes the text fields at a fixed width, padded with zeros.
            oWriter.Write(Fixed("LINE", 64)) : oWriter.Write(Fixed("Line 1 at shift end", 128)) : oWriter.Write(Fixed("PLANT", 16))
            ' The start time is written as a file time, followed by 6 seconds and 2 groups.
            oWriter.Write(dLast.AddSeconds(-5).ToFileTime) : oWriter.Write(6) : oWriter.Write(2)
            For Each sGroup As String In {"AREA", "PUMPS"}
                ' The last field is the parent: −1 for AREA and 0 for PUMPS, which puts PUMPS
                ' under AREA.
                oWriter.Write(Fixed(sGroup, 48)) : oWriter.Write(Fixed(sGroup & " group", 128)) : oWriter.Write(If(sGroup = "AREA", -1, 0))
            Next
            ' This 1000.0 is what the tags later report as SampleRateMs.
            oWriter.Write(1000.0) : oWriter.Write(-1L)
            oWriter.Write(3) : oWriter.Write(6) : oWriter.Write(6) : oWriter.Write(7)
            oWriter.Write(dLast.AddSeconds(-5).ToFileTime) : oWriter.Write(lData) : oWriter.Write(dLast.ToFileTime) : oWriter.Write(lData) : oWriter.Write(-1L)
            ' Tag ids follow entry order: FLOW 0, LEVEL 1, RUN 2. Each scaled value is raw × scale
            ' + offset.
            For Each oTag In {New With {.sName = "FLOW", .nType = UHMI.Tag.DataType.Float32, .nSize = 4S, .lBits = 0, .fdScale = 2.0, .fdOffset = 1.0},
                              New With {.sName = "LEVEL", .nType = UHMI.Tag.DataType.Integer16, .nSize = 2S, .lBits = 32, .fdScale = 0.5, .fdOffset = 0.0},
                              New With {.sName = "RUN", .nType = UHMI.Tag.DataType.Bit, .nSize = 1S, .lBits = 48, .fdScale = 1.0, .fdOffset = 0.0}}
                oWriter.Write(Fixed(oTag.sName, 48)) : oWriter.Write(Fixed(oTag.sName & " of pump 1", 128)) : oWriter.Write(Fixed("u", 32))
                oWriter.Write(1) : oWriter.Write(0)
                oWriter.Write(CShort(oTag.nType)) : oWriter.Write(oTag.nSize) : oWriter.Write(oTag.lBits) : oWriter.Write(oTag.fdScale) : oWriter.Write(oTag.fdOffset)
            Next
            ' FLOW's six raw values, newest first: 10 at dLast back to 15 five seconds earlier.
            For i As Integer = 0 To 5
                oWriter.Write(CSng(10 + i))
            Next
            ' LEVEL's raw values 100, 102, … 110, newest first.
            For i As Integer = 0 To 5
                oWriter.Write(CShort(100 + 2 * i))
            Next
            oWriter.Write(CByte(&H15)) ' RUN, newest first: 1, 0, 1, 0, 1, 0
            ' New Byte(n) has n + 1 elements, so this pads 42 − 36 − 1 = 5 zero bytes after the 37
            ' sample bytes. That fills 6 × 7 bytes in all, 7 being 4 + 2 + 1, the sizes of the
            ' three tags.
            oWriter.Write(New Byte(6 * 7 - 6 * 6 - 1 - 1) {})
        End Using
    End Sub

    Private Shared Function Fixed(ByVal sText As String, ByVal nLength As Integer) As Byte()
        Dim bField(nLength - 1) As Byte
        Text.Encoding.ASCII.GetBytes(sText, 0, sText.Length, bField, 0)
        Return bField
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(sDirectory, True)
    End Sub

    <Fact>
    Public Sub HeaderGroupsTagsAndTimeAreRead()
        Dim oSnapshot As UHMI.Snapshot = Prophecy.GetSnapshotLocal(sDirectory, "LINE.SNP")
        Assert.Equal({"LINE", "Line 1 at shift end", "PLANT", "LINE.SNP"}, {oSnapshot.SnapshotName, oSnapshot.Description, oSnapshot.SystemName, oSnapshot.FileName})
        Assert.Equal(dLast.AddSeconds(-5), oSnapshot.StartTime)
        Assert.Equal(6, oSnapshot.Seconds)
        ' Without a file name, the folder's snapshots come back keyed by file name.
        Assert.Equal(New Object() {"LINE.SNP"}, Prophecy.GetSnapshotLocal(sDirectory).Keys.Cast(Of Object).ToArray)

        Dim oGroup As UHMI.Group = Prophecy.GetSnapshotGroup(sDirectory, "LINE.SNP", 1)
        Assert.Equal({"PUMPS", "PUMPS group"}, {oGroup.GroupName, oGroup.Description})
        Assert.Equal({1, 0}, {oGroup.GroupId, oGroup.ParentGroupId})
        ' Group keys join the name and the parent id: AREA with −1, PUMPS with 0.
        Assert.Equal(New Object() {"AREA-1", "PUMPS0"}, Prophecy.GetSnapshotGroup(sDirectory, "LINE.SNP").Keys.Cast(Of Object).ToArray)

        ' The lowercase name still finds LEVEL.
        Dim oTag As UHMI.SnapshotTag = Prophecy.GetSnapshotTag(sDirectory, "LINE.SNP", "level")
        Assert.Equal({1, 0, 1}, {oTag.TagId, oTag.TrendId, oTag.GroupId})
        Assert.Equal(UHMI.Tag.DataType.Integer16, oTag.Type)
        Assert.Equal({0.5, 0.0, 1000.0}, {oTag.Scale, oTag.Offset, oTag.SampleRateMs})
        Assert.Equal("RUN", Prophecy.GetSnapshotTag(sDirectory, "LINE.SNP", 2).TagName)
        Assert.Equal(New Object() {"FLOW", "LEVEL", "RUN"}, Prophecy.GetSnapshotTag(sDirectory, "LINE.SNP").Keys.Cast(Of Object).ToArray)
        ' Sample index 0 is the newest, at dLast.
        Assert.Equal(dLast, Prophecy.GetSnapshotTime(sDirectory, "LINE.SNP", 0))
    End Sub

    <Fact>
    Public Sub SamplesAreScaledAveragedAndEndWhereTheDataEnds()
        Dim fsSamples(8) As Single
        ' The call takes three one-second samples back from dLast for each id, in the order asked.
        ' RUN's bits give 1, 0, 1; FLOW's 10, 11, 12 give 21, 23, 25; LEVEL's 100, 102, 104 give
        ' 50, 51, 52.
        Assert.Equal(3, Prophecy.GetSnapshotSamples(sDirectory, "LINE.SNP", New Integer() {2, 0, 1}, dLast, 1, 3, fsSamples))
        Assert.Equal(New Single() {1, 0, 1, 21, 23, 25, 50, 51, 52}, fsSamples)
        ReDim fsSamples(3)
        ' These are two-second averages from dLast − 1 s. (102 + 104) / 2 × 0.5 = 51.5 and (106 +
        ' 108) / 2 × 0.5 = 53.5. Then 110 alone gives 55 as the data ends, and the fourth sample
        ' has no data and reads NegativeInfinity.
        Assert.Equal(4, Prophecy.GetSnapshotSamples(sDirectory, "LINE.SNP", New Integer() {1}, dLast.AddSeconds(-1), 2, 4, fsSamples))
        Assert.Equal(New Single() {51.5, 53.5, 55, Single.NegativeInfinity}, fsSamples)
    End Sub

    <Fact>
    Public Sub UnknownIdsAndFoldersThrowAndDeleteRemovesTheFile()
        ' Tag id 3 and group 2 are each one past the last; a missing folder throws the same
        ' exception.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() Prophecy.GetSnapshotTag(sDirectory, "LINE.SNP", 3))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() Prophecy.GetSnapshotGroup(sDirectory, "LINE.SNP", 2))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() Prophecy.GetSnapshotLocal(Path.Combine(sDirectory, "none")))
        Prophecy.DeleteSnapshotLocal(sDirectory, "LINE.SNP")
        Assert.False(File.Exists(Path.Combine(sDirectory, "LINE.SNP")))
        ' After deletion, the reader returns a Snapshot with no name instead of throwing.
        Assert.Null(Prophecy.GetSnapshotLocal(sDirectory, "LINE.SNP").SnapshotName)
    End Sub

End Class
