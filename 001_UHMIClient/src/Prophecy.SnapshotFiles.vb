' Reads and deletes snapshot files, either by sending a delete request to the remote unit through
' ProphecyRequest or by working directly on files in a local directory. The local readers find a
' file with DirectoryInfo.GetFiles, use only the first match, open it read-only with shared
' reading, and parse it with the Prophecy snapshot record types. They all walk the same layout. A
' SnapshotHeader comes first, then GroupQuantity group descriptions of 180 bytes each, then a
' chain of rate sections linked by NextFP until it is -1. Each rate section is a SnapshotRate, a
' SnapshotBlock and TagQuantity tag entries.
Imports System.IO
Imports System.Text
Imports System.Reflection
Imports System.Runtime.InteropServices


Friend Partial Class Prophecy

#Region "UHMI Module 1.7 Functions"
    ' Global Frame Structure Variables
    '

    ' Public Sub DeleteSnapshotRemote
    ' Description   : Deletes a ASCIIZ sFileName.
    '
    '
    Public Sub DeleteSnapshotRemote(ByVal sFileName As String)
        ' Scratch space for the ASCII encoding. Names are cut to 35 characters below, so the
        ' encoded bytes always fit in these 36.
        Dim Buffer(0 To 35) As Byte
        Dim i As Short

        ' Reset first, because lFunctionStatus is assigned again below only when the request
        ' returns a positive value.
        ClearFunctionStatus()

        Dim DeleteSnapshotMessage As New ProphecyDeleteSnapshot

        ' A null name is sent as an empty ASCIIZ string, a single zero byte.
        If sFileName Is Nothing = True Then
            DeleteSnapshotMessage.bFileName(0) = 0
        Else
            ' A name of 36 characters or more is cut to 35, so the name and its zero terminator
            ' take at most 36 bytes. For example, a 40-character name keeps its first 35
            ' characters and the terminator goes at index 35.
            If sFileName.Length >= 36 Then sFileName = Left(sFileName, 35)
            ' Encoding.ASCII replaces characters outside ASCII with '?', so each character becomes
            ' exactly one byte. This keeps Buffer indexes aligned with string positions.
            System.Text.Encoding.ASCII.GetBytes(sFileName, 0, sFileName.Length, Buffer, 0)
            For i = 0 To sFileName.Length - 1
                DeleteSnapshotMessage.bFileName(i) = Buffer(i)
            Next
            ' When the loop ends, i equals sFileName.Length, so the terminator goes right after
            ' the last character. For an empty string the loop never runs and the zero goes at
            ' index 0.
            DeleteSnapshotMessage.bFileName(i) = 0
        End If


        ' Sends the serialized message with its header, the request and receive lengths and the
        ' request code. The status is read from the reply only when the call returns a positive
        ' value.
        If ProphecyRequest(DeleteSnapshotMessage.ToByteArray, DeleteSnapshotMessage.Header, ProphecyDeleteSnapshotRqstLength, ProphecyDeleteSnapshotRecvLength, ProphecyDeleteSnapshotRequest, 5000) > 0 Then
            lFunctionStatus = DeleteSnapshotMessage(bMsgBuffer)
        End If

    End Sub
    ''' <summary>
    ''' Builds the string one byte at a time with Chr, stopping at the first zero byte. If the array
    ''' has no zero, every byte is converted, and an empty array gives "".
    ''' </summary>
    Private Shared Function GetASCIIZString(ByVal oBytes() As Byte) As String
        ' Returns a Visual Basic String from a Terminated ASCII Array
        Dim i As Integer
        Dim sString As String

        sString = ""
        For i = 0 To oBytes.Length - 1
            If oBytes(i) = 0 Then Exit For
            sString = sString & Chr(oBytes(i))
        Next

        Return sString
    End Function


    ''' <summary>
    ''' sFileName is used as a GetFiles search pattern, so a wildcard can match several files, but
    ''' only the first file returned is deleted. If nothing matches, nothing is deleted and no error
    ''' is raised.
    ''' </summary>
    Public Shared Sub DeleteSnapshotLocal(ByVal sDirectory As String, _
            ByVal sFileName As String)
        Try
            Dim oFi As FileInfo() = Nothing
            Try
                Dim oDi As New DirectoryInfo(sDirectory)
                oFi = oDi.GetFiles(sFileName)
            Catch

                ' Whatever exception the path or the listing raises is replaced by an
                ' ArgumentOutOfRangeException. The same conversion is repeated in every local
                ' reader below.
                Throw New System.ArgumentOutOfRangeException()
            End Try

            If oFi.Length > 0 Then
                oFi(0).Delete()
            End If
        Catch oEx As Exception
            Throw (oEx)
        End Try
    End Sub

    ''' <summary>
    ''' Reads only the header at the start of the file. The returned Snapshot keeps its default
    ''' field values when no file matches.
    ''' </summary>
    Public Shared Function GetSnapshotLocal(ByVal sDirectory As String, _
            ByVal sFileName As String) As UHMI.Snapshot
        ' searches the specified directory for a snapshot file matching the
        ' supplied file name
        Dim s As New UHMI.Snapshot
        Dim oBr As BinaryReader
        Dim oFi As FileInfo()
        Dim oFs As FileStream
        Dim oSh As Prophecy.SnapshotHeader
        Try
        oFi = Nothing
        Try
            Dim oDi As New DirectoryInfo(sDirectory)
            oFi = oDi.GetFiles(sFileName)

        Catch
            Throw New System.ArgumentOutOfRangeException()
        End Try

            ' Only the first file returned by GetFiles is read. If none is returned, s is returned
            ' unchanged.
            If oFi.Length > 0 Then
                oFs = Nothing
                oBr = Nothing

                Try
                    oFs = New FileStream(oFi(0).FullName, FileMode.Open, _
                        FileAccess.Read, FileShare.Read)
                    oBr = New BinaryReader(oFs)

                    ' The SnapshotHeader constructor reads the header from the reader's current
                    ' position, which here is the start of the file.
                    oSh = New Prophecy.SnapshotHeader(oBr)

                    s.SnapshotName = oSh.SnapshotName
                    s.Description = oSh.Description
                    s.SystemName = oSh.SystemName
                    ' The header holds the start time as a Windows file time, and FromFileTime
                    ' turns it into a Date.
                    s.StartTime = FromFileTime(oSh.StartTime)
                    s.Seconds = oSh.Seconds

                    ' FileName is the bare name without the directory. That is the form the other
                    ' readers expect for sFileName, together with sDirectory.
                    s.FileName = oFi(0).Name
                    s.FileCreationTime = oFi(0).CreationTime

                Catch ex As Exception
                    Throw (ex)
                Finally
                    ' The reader is closed before the stream. Each one is closed only if it was
                    ' created, because opening the file or building the reader can throw first.
                    If oBr Is Nothing = False Then oBr.Close()
                    If oFs Is Nothing = False Then oFs.Close()
                End Try
            End If

        Catch oEx As Exception
            Throw (oEx)
        End Try

        Return s
    End Function

    ''' <summary>
    ''' Builds one Snapshot per *.SNP file, keyed by file name, so the SortedList returns them in
    ''' name order. A file that fails to open or parse stops the whole listing with its exception
    ''' instead of being skipped.
    ''' </summary>
    Public Shared Function GetSnapshotLocal(ByVal sDirectory As String) _
            As SortedList
        ' searches the specified directory for all SNP extension files 
        ' and extracts the file information to be returned to the caller

        Dim s As UHMI.Snapshot
        Dim slSnapshot As New SortedList
        Dim oBr As BinaryReader
        Dim oFi As FileInfo
        Dim oFiCollection As FileInfo()
        Dim oFs As FileStream

        Dim oSh As Prophecy.SnapshotHeader

        Try
            oFiCollection = Nothing
            Try
                Dim oDi As New DirectoryInfo(sDirectory)
                oFiCollection = oDi.GetFiles("*.SNP")
            Catch

                Throw New System.ArgumentOutOfRangeException()
            End Try

            For Each oFi In oFiCollection
                ' The stream is opened outside the inner Try. If opening fails, control leaves the
                ' loop through the outer handler and the Finally below does not run for that file.
                oFs = New FileStream(oFi.FullName, FileMode.Open, _
                FileAccess.Read, FileShare.Read)
                oBr = New BinaryReader(oFs)
                Try
                    oSh = New Prophecy.SnapshotHeader(oBr)

                    s.SnapshotName = oSh.SnapshotName
                    s.Description = oSh.Description
                    s.SystemName = oSh.SystemName
                    s.StartTime = FromFileTime(oSh.StartTime)
                    s.Seconds = oSh.Seconds

                    s.FileName = oFi.Name
                    s.FileCreationTime = oFi.CreationTime

                    ' SortedList.Add throws on a duplicate key. File names inside one directory
                    ' are distinct, so each file gets its own entry.
                    slSnapshot.Add(s.FileName, s)
                Catch ex As Exception
                    Throw (ex)
                Finally
                    If oBr Is Nothing = False Then
                        oBr.Close()
                        oBr = Nothing
                    End If
                    If oFs Is Nothing = False Then
                        oFs.Close()
                        oFs = Nothing
                    End If
                End Try
            Next
        Catch ex As Exception
            Throw (ex)
        End Try

        Return slSnapshot
    End Function

    ' GetSnapshotTag
    ' retrieves the tag information of the given tag by locating
    ' it within the specified snapshot file
    Public Shared Function GetSnapshotTag(ByVal sDirectory As String, _
        ByVal sFileName As String, _
        ByVal lSnapshotTagId As Integer) As UHMI.SnapshotTag


        ' Tag ids number the tags consecutively across all rate sections in file order, and
        ' TrendId is the index of the section holding the tag. A missing file returns this default
        ' SnapshotTag, while an id past the last tag throws.
        Dim st As New UHMI.SnapshotTag
        Dim oBr As BinaryReader
        Dim oFi As FileInfo()
        Dim oFs As FileStream
        Dim i As Integer, j As Integer
        Dim oSb As Prophecy.SnapshotBlock
        Dim oSh As Prophecy.SnapshotHeader
        Dim oSr As Prophecy.SnapshotRate
        Dim oStd As Prophecy.SnapshotTagDescription
        Dim oSti As Prophecy.SnapshotTagInfo

        Try
            ' open then acquire the file information
            oFi = Nothing
            Try
                Dim oDi As New DirectoryInfo(sDirectory)
                oFi = oDi.GetFiles(sFileName)

            Catch
                Throw New System.ArgumentOutOfRangeException()
            End Try

            If oFi.Length > 0 Then
                oFs = Nothing
                oBr = Nothing

                Try
                    oFs = New FileStream(oFi(0).FullName, FileMode.Open, _
                        FileAccess.Read, FileShare.Read)
                    oBr = New BinaryReader(oFs)

                    ' retrieve the default data
                    oSh = New Prophecy.SnapshotHeader(oBr)
                    ' Skips the group description table to reach the first rate section, moving
                    ' GroupQuantity times 180 bytes. For example, 4 groups skip 720 bytes.
                    oFs.Position += oSh.GroupQuantity * 180


                    ' establiash some helper variables
                    oSr = New Prophecy.SnapshotRate
                    oSb = New Prophecy.SnapshotBlock
                    oStd = New Prophecy.SnapshotTagDescription
                    oSti = New Prophecy.SnapshotTagInfo

                    ' locate the tag id given a SnapshotRecord
                    j = 0
                    ' i holds the number of tags in the sections already passed, and j counts
                    ' those sections.
                    i = 0 ' tag count
                    Do
                        ' acquire the header, block and description
                        oSr.Read(oBr)
                        oSb.Read(oBr)
                        ' The tag is in this section when its id is below the running total that
                        ' includes this section's tags.
                        If (lSnapshotTagId < i + oSb.TagQuantity) Then
                            'In this block, seek onto the tag's description
                            oFs.Position += (oSb.TagQuantity - (i + oSb.TagQuantity - lSnapshotTagId)) * 240
                            ' The seek above simplifies to (id - i) tag entries of 240 bytes.
                            ' Example with sections of 5 and 4 tags: id 7 fails the test in the
                            ' first section and i becomes 5. In the second section 7 < 9 holds,
                            ' and the seek is (4 - 2) * 240 = 480 bytes, passing tags 5 and 6. The
                            ' tag then gets TrendId 1.
                            st.SampleRateMs = oSr.SampleRateMs
                            oStd.Read(oBr)
                            st.TagName = oStd.TagName
                            st.Description = oStd.Description
                            st.Units = oStd.Units
                            st.GroupId = oStd.GroupId
                            st.Flags = oStd.Flags

                            ' The info record is read straight after the description, so each tag
                            ' entry is a description followed by its info record.
                            oSti.Read(oBr)
                            st.Type = oSti.DataType
                            st.Size = oSti.Size
                            st.Offset = oSti.Offset
                            st.Scale = oSti.Scale
                            st.TagId = lSnapshotTagId
                            st.TrendId = j
                            ' Exit Try leaves through the Finally, which closes the file, and then
                            ' continues to Return st.
                            Exit Try
                        Else
                            i += oSb.TagQuantity
                        End If
                        j += 1

                        'Find next rate block FP and keep searching
                        If oSr.NextFP <> -1 Then oFs.Position = oSr.NextFP
                    Loop Until oSr.NextFP = -1
                    ' Reached only when the NextFP chain ends without the id being found, so an id
                    ' beyond the last tag throws here.
                    Throw New System.ArgumentOutOfRangeException()

                Catch ex As Exception
                    Throw (ex)
                Finally
                    If oBr Is Nothing = False Then oBr.Close()
                    If oFs Is Nothing = False Then oFs.Close()
                End Try
            End If
        Catch oEx As Exception
            Throw (oEx)
        End Try

        Return st
    End Function


    Public Shared Function GetSnapshotTag(ByVal sDirectory As String, _
            ByVal sFileName As String, _
            ByVal sSnapshotTagName As String) As UHMI.SnapshotTag
        ' given a snapshot's file and tag name, this function will extract
        ' the historic tag's information

        Dim st As New UHMI.SnapshotTag
        ' Matches on the trimmed, case-insensitive tag name, and the first match in file order
        ' wins. TagId and TrendId are numbered the same way as in the lookup by id.
        Dim oBr As BinaryReader
        Dim oFi As FileInfo()
        Dim oFs As FileStream
        Dim i As Integer, j As Integer, k As Integer
        Dim oSb As Prophecy.SnapshotBlock
        Dim oSh As Prophecy.SnapshotHeader
        Dim oSr As Prophecy.SnapshotRate
        Dim oStd As Prophecy.SnapshotTagDescription
        Dim oSti As Prophecy.SnapshotTagInfo

        Try
            ' open then acquire the file information
            oFi = Nothing
            Try
                Dim oDi As New DirectoryInfo(sDirectory)
                oFi = oDi.GetFiles(sFileName)
            Catch
                Throw New System.ArgumentOutOfRangeException()
            End Try

            If oFi.Length > 0 Then
                oFs = Nothing
                oBr = Nothing

                Try
                    oFs = New FileStream(oFi(0).FullName, FileMode.Open, _
                        FileAccess.Read, FileShare.Read)
                    oBr = New BinaryReader(oFs)

                    ' retrieve the default data
                    oSh = New Prophecy.SnapshotHeader(oBr)
                    ' Skips the 180-byte group descriptions so that reading starts at the first
                    ' rate section.
                    oFs.Position += oSh.GroupQuantity * 180

                    ' establiash some helper variables
                    oSr = New Prophecy.SnapshotRate
                    oSb = New Prophecy.SnapshotBlock
                    oStd = New Prophecy.SnapshotTagDescription
                    oSti = New Prophecy.SnapshotTagInfo

                    ' locate the tag given a SnapshotRecord
                    i = 0 ' rate header count
                    k = 0 ' tag count
                    Do
                        ' acquire the header, block and description
                        oSr.Read(oBr)
                        oSb.Read(oBr)

                        For j = 0 To oSb.TagQuantity - 1
                            ' For a tag that does not match, the description is read and then 24
                            ' bytes are skipped, which leaves the stream at the next tag's
                            ' description.
                            oStd.Read(oBr)
                            If oStd.TagName.Trim.ToUpper = _
                                    sSnapshotTagName.Trim.ToUpper Then
                                st.SampleRateMs = oSr.SampleRateMs
                                st.TagName = oStd.TagName
                                st.Description = oStd.Description
                                st.Units = oStd.Units
                                st.GroupId = oStd.GroupId
                                st.Flags = oStd.Flags

                                oSti.Read(oBr)
                                st.Type = oSti.DataType
                                st.Size = oSti.Size
                                st.Offset = oSti.Offset
                                st.Scale = oSti.Scale
                                ' k is the tag's position across all sections, which is the same
                                ' id the lookup by id accepts.
                                st.TagId = k
                                st.TrendId = i

                                Exit Try
                            Else
                                ' seek to next description
                                oFs.Position += 24
                                k += 1
                            End If
                        Next
                        i += 1

                        'Find next rate block FP and keep searching
                        If oSr.NextFP <> -1 Then oFs.Position = oSr.NextFP
                    Loop Until oSr.NextFP = -1
                    ' Reached only when no tag in any section has the requested name.
                    Throw New System.ArgumentOutOfRangeException()

                Catch ex As Exception
                    Throw (ex)
                Finally
                    If oBr Is Nothing = False Then oBr.Close()
                    If oFs Is Nothing = False Then oFs.Close()
                End Try
            End If
        Catch oEx As Exception
            Throw (oEx)
        End Try

        Return st
    End Function


    Public Shared Function GetSnapshotTag(ByVal sDirectory As String, _
            ByVal sFileName As String) As SortedList
        ' given a snapshot's file, this function will extract the snapshot tag directory 
        ' informationm and and return a list containing the tag information       

        Dim st As UHMI.SnapshotTag
        ' Collects every tag in the file, keyed by TagName. SortedList.Add throws on a repeated
        ' name, which aborts the whole call. If no file matches, the list comes back empty.
        Dim slTags As New SortedList()
        Dim oBr As BinaryReader
        Dim oFi As FileInfo()
        Dim oFs As FileStream
        Dim i As Integer, j As Integer, k As Integer
        Dim oSb As Prophecy.SnapshotBlock
        Dim oSh As Prophecy.SnapshotHeader
        Dim oSr As Prophecy.SnapshotRate
        Dim oStd As Prophecy.SnapshotTagDescription
        Dim oSti As Prophecy.SnapshotTagInfo

        Try
            ' open and acquire the file information
            oFi = Nothing
            Try
                Dim oDi As New DirectoryInfo(sDirectory)
                oFi = oDi.GetFiles(sFileName)
            Catch
                Throw New System.ArgumentOutOfRangeException()
            End Try

            If oFi.Length > 0 Then
                oFs = Nothing
                oBr = Nothing

                Try
                    oFs = New FileStream(oFi(0).FullName, FileMode.Open, _
                        FileAccess.Read, FileShare.Read)
                    oBr = New BinaryReader(oFs)

                    ' retrieve the default data
                    oSh = New Prophecy.SnapshotHeader(oBr)
                    oFs.Position += oSh.GroupQuantity * 180

                    ' establiash some helper variables
                    oSr = New Prophecy.SnapshotRate
                    oSb = New Prophecy.SnapshotBlock
                    oStd = New Prophecy.SnapshotTagDescription
                    oSti = New Prophecy.SnapshotTagInfo

                    ' locate the tag given a SnapshotRecord
                    i = 0 ' rate header count
                    k = 0 ' tag count
                    Do
                        ' acquire the header, block and description
                        oSr.Read(oBr)
                        oSb.Read(oBr)

                        For j = 0 To oSb.TagQuantity - 1
                            ' Each entry is read in full, description then info, so the stream
                            ' moves from tag to tag inside a section without any seeking.
                            st.SampleRateMs = oSr.SampleRateMs
                            oStd.Read(oBr)
                            st.TagName = oStd.TagName
                            st.Description = oStd.Description
                            st.Units = oStd.Units
                            st.GroupId = oStd.GroupId
                            st.Flags = oStd.Flags

                            oSti.Read(oBr)
                            st.Type = oSti.DataType
                            st.Size = oSti.Size
                            st.Offset = oSti.Offset
                            st.Scale = oSti.Scale
                            ' k runs across all sections and i counts sections, so TagId and
                            ' TrendId agree with the single-tag lookups.
                            st.TagId = k
                            st.TrendId = i

                            slTags.Add(st.TagName, st)

                            k += 1
                        Next
                        i += 1

                        'Find next rate block FP and keep searching
                        If oSr.NextFP <> -1 Then oFs.Position = oSr.NextFP
                    Loop Until oSr.NextFP = -1

                Catch ex As Exception
                    Throw (ex)
                Finally
                    If oBr Is Nothing = False Then oBr.Close()
                    If oFs Is Nothing = False Then oFs.Close()
                End Try
            End If
        Catch oEx As Exception
            Throw (oEx)
        End Try

        Return slTags
    End Function


    Public Shared Function GetSnapshotGroup(ByVal sDirectory As String, _
            ByVal sFileName As String, _
            ByVal lSnapshotGroupId As Integer) As UHMI.Group
        ' Given the snapshot file and the group id, this function will
        ' extract the group record of interest and return the group metarecord
        ' to the called.
        Dim gr As New UHMI.Group
        Dim oBr As BinaryReader
        Dim oFi As FileInfo()
        Dim oFs As FileStream
        Dim oSgd As Prophecy.SnapshotGroupDescription
        Dim oSh As Prophecy.SnapshotHeader
        Try
            ' retrieve file information
            oFi = Nothing
            Try
                Dim oDi As New DirectoryInfo(sDirectory)
                oFi = oDi.GetFiles(sFileName)
            Catch

                Throw New System.ArgumentOutOfRangeException()
            End Try

            If oFi.Length > 0 Then
                oFs = Nothing
                oBr = Nothing

                Try
                    oFs = New FileStream(oFi(0).FullName, FileMode.Open, _
                        FileAccess.Read, FileShare.Read)
                    oBr = New BinaryReader(oFs)

                    ' retrieve the header and group
                    oSh = New Prophecy.SnapshotHeader(oBr)
                    oSgd = New Prophecy.SnapshotGroupDescription

                    ' Only ids below GroupQuantity are looked up. Any larger id throws.
                    If lSnapshotGroupId < oSh.GroupQuantity Then
                        ' Group descriptions follow the header directly at 180 bytes each, so id 3
                        ' starts 540 bytes past the header.
                        oFs.Position += (lSnapshotGroupId * 180)
                        oSgd.Read(oBr)
                        gr.GroupName = oSgd.GroupName
                        gr.Description = oSgd.Description
                        gr.ParentGroupId = oSgd.ParentGroupId
                        ' GroupId is the requested index, which is the group's position in the
                        ' description table.
                        gr.GroupId = lSnapshotGroupId
                    Else
                        Throw New System.ArgumentOutOfRangeException()
                    End If

                Catch ex As Exception
                    Throw (ex)
                Finally
                    If oBr Is Nothing = False Then oBr.Close()
                    If oFs Is Nothing = False Then oFs.Close()
                End Try
            End If
        Catch oEx As Exception
            Throw (oEx)
        End Try

        Return gr
    End Function


    Public Shared Function GetSnapshotGroup(ByVal sDirectory As String, _
            ByVal sFileName As String) As SortedList
        ' given a snapshot's file, this function will extract the snapshot group
        ' directory informationm and and return a list containing the group
        ' information

        Dim gr As UHMI.SnapshotGroup
        ' Returns every group description in file order. If no file matches, the list is empty.
        Dim lGroups As New SortedList
        Dim oBr As BinaryReader
        Dim oFi As FileInfo()
        Dim oFs As FileStream
        Dim i As Integer, j As Integer
        Dim oSgd As Prophecy.SnapshotGroupDescription
        Dim oSh As Prophecy.SnapshotHeader

        Try
            oFi = Nothing
            Try
                Dim oDi As New DirectoryInfo(sDirectory)
                oFi = oDi.GetFiles(sFileName)
            Catch

                Throw New System.ArgumentOutOfRangeException()
            End Try

            If oFi.Length > 0 Then
                oFs = Nothing
                oBr = Nothing

                Try
                    oFs = New FileStream(oFi(0).FullName, FileMode.Open, _
                        FileAccess.Read, FileShare.Read)
                    oBr = New BinaryReader(oFs)
                    ' retrieve the header and group descriptor
                    oSh = New Prophecy.SnapshotHeader(oBr)
                    oSgd = New Prophecy.SnapshotGroupDescription

                    ' locate the group given a SnapshotRecord
                    j = 0
                    ' Reads the descriptions back to back right after the header. A GroupQuantity
                    ' of 0 leaves the list empty.
                    For i = 0 To oSh.GroupQuantity - 1
                        oSgd.Read(oBr)
                        gr.GroupName = oSgd.GroupName
                        gr.Description = oSgd.Description
                        gr.ParentGroupId = oSgd.ParentGroupId
                        ' j always equals i here, so GroupId is the group's index in the table,
                        ' the same index GetSnapshotGroup by id accepts.
                        gr.GroupId = j
                        ' The key joins the name and the parent id, so "Pumps" under parent 2
                        ' becomes "Pumps2". Groups with the same name under different parents can
                        ' coexist, while a repeated name and parent pair throws from
                        ' SortedList.Add.
                        lGroups.Add(gr.GroupName & gr.ParentGroupId.ToString, gr)
                        j += 1
                    Next

                Catch ex As Exception
                    Throw (ex)
                Finally
                    If oBr Is Nothing = False Then oBr.Close()
                    If oFs Is Nothing = False Then oFs.Close()
                End Try
            End If
        Catch oEx As Exception
            Throw (oEx)
        End Try

        Return lGroups
    End Function
#End Region    'UHMI Module 1.7 Functions

End Class
