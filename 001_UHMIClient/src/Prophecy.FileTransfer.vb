Imports System.Text

Partial Class Prophecy
#Region "Constants and enumerations"
#End Region

#Region "Variables"
#End Region

  Public Sub RetrieveFile(sLocalFolder As String, sRemoteFolder As String, sRemoteFileName As String, Optional ByVal fRetrieveFileDelegate As UHMI.RetrieveFileDelegate = Nothing)
    Dim lHandle As Long = 0
    Dim dlFilePointer As Long = 0
    Dim dlFileSize As Long = 0
    Dim nBytes As Integer = 0
    Dim nMsgLength As Short
    Dim nStatus As Integer = 0
    Dim bCancel As Boolean

    Dim sSIPFileName As String
    ' The download is written under a .SIP name (a case-insensitive swap of .SNP) and renamed to
    ' the remote name only once it is complete. A name without .SNP is written under its final
    ' name from the start.
    sSIPFileName = Replace(sRemoteFileName, ".SNP", ".SIP", , , vbTextCompare)

    bCancel = False
    ClearFunctionStatus()
    lHandle = OpenFile(sRemoteFileName, dlFileSize)
    ' Both 0 and -1 mean no handle was opened. Nothing is then written locally and CloseFile is
    ' not called.
    If (lHandle <> 0) And (lHandle <> -1) Then
      If fRetrieveFileDelegate IsNot Nothing Then
        'Checks to see if we have a delegate or if the calling code passed
        'a NULL value for the delegate to answer this file transfer.
        fRetrieveFileDelegate.Invoke(dlFileSize, dlFilePointer, bCancel)
        ' Cancelling at this first callback, where the pointer is still 0, returns before the
        ' local file is created.
        If bCancel Then
          CloseFile(lHandle)
          Exit Sub
        End If
      End If

      Dim oStream As System.IO.FileStream = Nothing
      Try
        Try
          ' FileMode.Create truncates any existing .SIP file. If the file cannot be opened, the
          ' status set here skips the loop and is copied to lFunctionStatus.
          oStream = New System.IO.FileStream(sLocalFolder & "\" & sSIPFileName, System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite, System.IO.FileShare.Read)
        Catch
          nStatus = UHMI.FileAttribute.FileLockedCannotOpen
        End Try
        Dim oRetrieveFile As New ProphecyRetrieveFile
        oRetrieveFile.dlFileHandle = lHandle
        While ((nStatus = 0) And (dlFilePointer < dlFileSize))
          oRetrieveFile.dlFilePointer = dlFilePointer
          ' Chunks are at most 32731 bytes, so the reply length 36 + 32731 = 32767 fits in a
          ' Short. A 70000-byte file goes as 32731, 32731 and 4538.
          oRetrieveFile.lBytes = IIf((dlFilePointer + 32731) < dlFileSize, 32731S, dlFileSize - dlFilePointer)
          nMsgLength = ProphecyRetrieveFileRecvLength + oRetrieveFile.lBytes
          If ProphecyRequest(oRetrieveFile.ToByteArray, oRetrieveFile.Header, ProphecyRetrieveFileRqstLength, nMsgLength, ProphecyCommand.RetrieveFile, 5000) > 0 Then
            nStatus = oRetrieveFile(bMsgBuffer)
            nBytes = oRetrieveFile.Bytes(bMsgBuffer)
            ' The chunk data follows a 36-byte reply prefix.
            oStream.Write(bMsgBuffer, 36, nBytes)
            dlFilePointer = dlFilePointer + nBytes
            If fRetrieveFileDelegate IsNot Nothing Then
              'Updates the progress for the calling application on the file that is currently
              'being transferred to the client.
              fRetrieveFileDelegate.Invoke(dlFileSize, dlFilePointer, bCancel)
              ' Cancelling here still runs Finally, which deletes the partial file and closes the
              ' handle.
              If bCancel Then
                Exit Sub
              End If
            End If
          Else
            ' A failed request leaves the pointer short of the size, so Finally deletes the
            ' partial file.
            Exit While
          End If
        End While

      Catch ex As Exception
        Throw ex
      Finally
        If (oStream IsNot Nothing) Then
          oStream.Close()
        End If
        Try
          Dim sIncomingDirectory As New System.IO.DirectoryInfo(sLocalFolder)
          Dim FoundFiles() As System.IO.FileInfo = sIncomingDirectory.GetFiles(sSIPFileName)
          If FoundFiles.Length > 0 Then
            ' Completion is judged only by the pointer reaching the size. A zero-size file skips
            ' the loop and is renamed while empty, replacing any file of that name. Cleanup
            ' errors are ignored.
            If dlFilePointer < dlFileSize Then
              ' The file transfer did not complete 
              ' remove the file
              FoundFiles(0).Delete()
            Else
              ' The file transfer completed.  Return the file to its original name
              System.IO.File.Delete(sLocalFolder & "\" & sRemoteFileName)
              FoundFiles(0).MoveTo(sLocalFolder & "\" & sRemoteFileName)
            End If
          End If
        Catch
        End Try
        CloseFile(lHandle)
        If nStatus <> 0 Then
          lFunctionStatus = nStatus
        End If
      End Try
    End If
  End Sub

  Public Sub DeleteFile(sFileName As String)
    Dim bAsciiName(ProphecyMaxPathLength - 1) As Byte
    ClearFunctionStatus()

    With New ProphecyDeleteFile
      If sFileName Is Nothing Then
        .bFileName(0) = 0
      Else
        ' Truncate to 259 characters so the zero terminator still fits in the 260-byte field.
        If sFileName.Length >= ProphecyMaxPathLength Then
          sFileName = Left$(sFileName, ProphecyMaxPathLength - 1)
        End If
        Encoding.ASCII.GetBytes(sFileName, 0, sFileName.Length, bAsciiName, 0)
        Dim nChar As Short
        For nChar = 0 To sFileName.Length - 1
          .bFileName(nChar) = bAsciiName(nChar)
        Next
        ' After the loop nChar equals the string length, so the terminator goes right after the
        ' last character. An empty name gets its terminator at 0.
        .bFileName(nChar) = 0
      End If

      ' The request is the 28-byte header plus the 260-byte name. The reply is the header plus a
      ' 4-byte status. If the request fails, lFunctionStatus keeps its cleared value.
      If ProphecyRequest(.ToByteArray, .Header, ProphecyDeleteFileRqstLength, ProphecyDeleteFileRecvLength, ProphecyCommand.DeleteFile, 5000) > 0 Then
        lFunctionStatus = .Status(bMsgBuffer)
      End If
    End With
  End Sub
End Class
