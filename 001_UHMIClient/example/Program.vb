''' <summary>
''' A caller's use of UHMIClient: values and tag info from a SIGMA server, the connection state of a
''' Prophecy server, and a snapshot file read from disk.
''' Run: mono UHMIClientExample.exe [host] [sigma port] [prophecy port]
''' </summary>
Module Program

    Sub Main(ByVal sArgs() As String)
        Dim sHost As String = If(sArgs.Length > 0, sArgs(0), "127.0.0.1")
        Dim lSigmaPort As Integer = If(sArgs.Length > 1, CInt(sArgs(1)), 25856)
        Dim lProphecyPort As Integer = If(sArgs.Length > 2, CInt(sArgs(2)), 25857)

        ' SIGMA: tag id, raw and scaled values written and read back, tag info.
        Dim oSigma As New SIGMA(sHost, lSigmaPort)
        ' WaitFor gives up silently after 10 seconds, so the state printed next may still be
        ' something other than Connected.
        WaitFor(Function() oSigma.oConnectionState = SIGMA.ConnectionState.Connected)
        Console.WriteLine("SIGMA " & sHost & ":" & lSigmaPort & " " & oSigma.oConnectionState.ToString)
        ' The id is fetched once. The calls below mix the id and name overloads for the same tag.
        Dim lTagId As Integer = oSigma.GetTagId("TANK1_LEVEL")
        Console.WriteLine("TANK1_LEVEL id " & lTagId & ": raw " & oSigma.GetRawTagValue(lTagId) & ", scaled " & oSigma.GetScaledTagValue(lTagId))
        oSigma.SetRawTagValue(lTagId, 5000)
        Console.WriteLine("set raw 5000: raw " & oSigma.GetRawTagValue(lTagId) & ", scaled " & oSigma.GetScaledTagValue("TANK1_LEVEL"))
        oSigma.SetScaledTagValue("TANK1_LEVEL", 100.0)
        Console.WriteLine("set scaled 100: raw " & oSigma.GetRawTagValue("TANK1_LEVEL") & ", scaled " & oSigma.GetScaledTagValue(lTagId))
        Dim oTag As SIGMA.Tag = oSigma.GetTag(lTagId)
        Console.WriteLine("tag info: " & oTag.sTagName & ", " & oTag.oDataType.ToString & ", scale " & oTag.fdScale & ", offset " & oTag.fdOffset & ", exception " & oTag.bException)
        ' The returned id is ignored, and the failed lookup shows only in nFunctionStatus.
        oSigma.GetTagId("NO_SUCH_TAG")
        Console.WriteLine("NO_SUCH_TAG: status " & oSigma.nFunctionStatus)
        oSigma.Shutdown()

        ' Prophecy: the hello is the server's licence check.
        Dim oProphecy As New Prophecy(sHost, UHMI.LicenseType.Standard, lProphecyPort)
        ' The wait ends as soon as the state leaves Disconnected, whatever the new state is. That
        ' is why lTransportStatus is printed with it.
        WaitFor(Function() oProphecy.oConnectionState <> Prophecy.ConnectionState.Disconnected)
        Console.WriteLine("Prophecy " & sHost & ":" & lProphecyPort & " " & oProphecy.oConnectionState.ToString & " (status " & oProphecy.lTransportStatus & ")")
        oProphecy.Shutdown()

        ' A snapshot file on disk: header, tags and samples.
        Dim sDirectory As String = Path.Combine(Path.GetTempPath(), "UHMIClientExample")
        Directory.CreateDirectory(sDirectory)
        ' With the last sample at 12:00:00, the start time written into the file is 11:59:56.
        WriteSnapshot(Path.Combine(sDirectory, "EXAMPLE.SNP"), New Date(2024, 1, 1, 12, 0, 0))
        Dim oSnapshot As UHMI.Snapshot = Prophecy.GetSnapshotLocal(sDirectory, "EXAMPLE.SNP")
        Console.WriteLine("snapshot " & oSnapshot.FileName & ": " & oSnapshot.SnapshotName & " (" & oSnapshot.Description & "), " & oSnapshot.Seconds & " s from " & oSnapshot.StartTime.ToString("yyyy-MM-dd HH:mm:ss"))
        For Each oEntry As DictionaryEntry In Prophecy.GetSnapshotTag(sDirectory, "EXAMPLE.SNP")
            Dim oSnapshotTag As UHMI.SnapshotTag = oEntry.Value
            Dim fsSamples(2) As Single
            ' Three samples per tag are read, starting at the time GetSnapshotTime returns for
            ' index 0, into the three-slot fsSamples.
            Prophecy.GetSnapshotSamples(sDirectory, "EXAMPLE.SNP", New Integer() {oSnapshotTag.TagId}, Prophecy.GetSnapshotTime(sDirectory, "EXAMPLE.SNP", 0), 1, 3, fsSamples)
            Console.WriteLine("  " & oSnapshotTag.TagName & " [" & oSnapshotTag.Units & "]: " & String.Join(", ", fsSamples))
        Next
        ' The snapshot file is removed at the end, but the temp folder is left in place.
        Prophecy.DeleteSnapshotLocal(sDirectory, "EXAMPLE.SNP")
    End Sub

    ''' <summary>
    ''' Polls every 50 ms for up to 10 seconds and returns without any signal when time runs out.
    ''' </summary>
    Private Sub WaitFor(ByVal fCondition As Func(Of Boolean))
        Dim dUntil As Date = Date.Now.AddSeconds(10)
        Do Until fCondition() OrElse Date.Now > dUntil
            Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>
    ''' One group, one 1000 ms rate with two tags (FLOW Float32, LEVEL Integer16) and five samples
    ''' ending at dLast, newest first.
    ''' </summary>
    Private Sub WriteSnapshot(ByVal sFile As String, ByVal dLast As Date)
        ' The byte offset where sample data begins equals the size of everything written before
        ' it: 224 header, 180 group, 16, 56, and two 240-byte tags, 956 in all.
        Dim lData As Long = 224 + 180 + 16 + 56 + 2 * 240
        Using oWriter As New BinaryWriter(File.Create(sFile))
            oWriter.Write(Fixed("EXAMPLE", 64)) : oWriter.Write(Fixed("Example snapshot", 128)) : oWriter.Write(Fixed("LINE1", 16))
            ' The header is 64 + 128 + 16 + 8 + 4 + 4 = 224 bytes. The start lies 4 seconds before
            ' dLast, so the five samples at 1000 ms end exactly at dLast.
            oWriter.Write(dLast.AddSeconds(-4).ToFileTime) : oWriter.Write(5) : oWriter.Write(1)
            ' The group is 48 + 128 + 4 = 180 bytes, with -1 written as a 4-byte Integer.
            oWriter.Write(Fixed("PUMPS", 48)) : oWriter.Write(Fixed("Pump group", 128)) : oWriter.Write(-1)
            ' A Double and a Long add 16 bytes.
            oWriter.Write(1000.0) : oWriter.Write(-1L)
            oWriter.Write(2) : oWriter.Write(5) : oWriter.Write(5) : oWriter.Write(6)
            ' Four Integers above and these five Longs add the 56 bytes counted in lData.
            oWriter.Write(dLast.AddSeconds(-4).ToFileTime) : oWriter.Write(lData) : oWriter.Write(dLast.ToFileTime) : oWriter.Write(lData) : oWriter.Write(-1L)
            ' Each tag record is 48 + 128 + 32 + 4 + 4 + 2 + 2 + 4 + 8 + 8 = 240 bytes. nSize is a
            ' Short and lBits an Integer, so their writes have those widths.
            For Each oTag In {New With {.sName = "FLOW", .sUnits = "m3/h", .nType = UHMI.Tag.DataType.Float32, .nSize = 4S, .lBits = 0, .fdScale = 2.0, .fdOffset = 1.0},
                              New With {.sName = "LEVEL", .sUnits = "%", .nType = UHMI.Tag.DataType.Integer16, .nSize = 2S, .lBits = 32, .fdScale = 0.5, .fdOffset = 0.0}}
                oWriter.Write(Fixed(oTag.sName, 48)) : oWriter.Write(Fixed(oTag.sName & " of pump 1", 128)) : oWriter.Write(Fixed(oTag.sUnits, 32))
                oWriter.Write(0) : oWriter.Write(0)
                oWriter.Write(CShort(oTag.nType)) : oWriter.Write(oTag.nSize) : oWriter.Write(oTag.lBits) : oWriter.Write(oTag.fdScale) : oWriter.Write(oTag.fdOffset)
            Next
            ' The FLOW block holds five Singles, 10 to 14. It is written before the LEVEL block of
            ' five Shorts, 100 to 104.
            For i As Integer = 0 To 4
                oWriter.Write(CSng(10 + i))
            Next
            For i As Integer = 0 To 4
                oWriter.Write(CShort(100 + i))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Returns a zero-filled field of nLength bytes with the text's ASCII bytes at its start, so
    ''' shorter text is padded with zeros.
    ''' </summary>
    Private Function Fixed(ByVal sText As String, ByVal nLength As Integer) As Byte()
        Dim bField(nLength - 1) As Byte
        Text.Encoding.ASCII.GetBytes(sText, 0, sText.Length, bField, 0)
        Return bField
    End Function

End Module
