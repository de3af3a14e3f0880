' Verification helpers. CheckValidChar tests names against a fixed table of allowed character
' codes. NewMessageMap and DrawMessage build a small bitmap for each message, one pixel column per
' four bits, and paint each variable's span in a color that depends on its bit size and trend
' flag. VerifyMessages lays out message names and their map images on a tab page, and lists the
' unused messages separately. TrendFileSizes works out raw and reduced trend file sizes from the
' Trends settings, or from built-in defaults when there is no connection string.
Option Explicit On
Option Infer Off

Imports System.Data.SqlClient
Imports FendaToCommon

Module VerifySupport

    ''' <summary>
    ''' Each pixel column of a message map stands for four bits of the message.
    ''' </summary>
    Private Const BitsPerPixel As Integer = 4

    ' This function returns the character code of the first character that is not valid in the name.
    ' Returns -1 if the name is valid.
    Public Function CheckValidChar(ByVal Name As String) As Int16

        ' Get an array to store characters that would be valid.
        Static bValidChar(255) As Boolean
        ' Static locals keep the table between calls, so it is filled only on the first call.
        Static bInitialized As Boolean

        ' Local loop counter.
        Dim ii As Int16

        ' After this block, the allowed codes are 36, 46, 48–57, 65–91, 93, 95 and 97–122, and
        ' every other code up to 255 is rejected.
        If (bInitialized = False) Then
            bInitialized = True

            ' Control characters are not valid.

            bValidChar(0) = False
            bValidChar(1) = False
            bValidChar(2) = False
            bValidChar(3) = False
            bValidChar(4) = False
            bValidChar(5) = False
            bValidChar(6) = False
            bValidChar(7) = False
            bValidChar(8) = False
            bValidChar(9) = False

            bValidChar(10) = False
            bValidChar(11) = False
            bValidChar(12) = False
            bValidChar(13) = False
            bValidChar(14) = False
            bValidChar(15) = False
            bValidChar(16) = False
            bValidChar(17) = False
            bValidChar(18) = False
            bValidChar(19) = False

            bValidChar(20) = False
            bValidChar(21) = False
            bValidChar(22) = False
            bValidChar(23) = False
            bValidChar(24) = False
            bValidChar(25) = False
            bValidChar(26) = False
            bValidChar(27) = False
            bValidChar(28) = False
            bValidChar(29) = False

            bValidChar(30) = False
            bValidChar(31) = False

            ' Value of 32 is a space so this can not be valid.
            bValidChar(32) = False
            bValidChar(33) = False
            bValidChar(34) = False
            bValidChar(35) = False

            ' Value of 36 is the $ character, which is allowed.
            bValidChar(36) = True

            bValidChar(37) = False
            bValidChar(38) = False
            bValidChar(39) = False
            bValidChar(40) = False
            bValidChar(41) = False
            bValidChar(42) = False
            bValidChar(43) = False
            bValidChar(44) = False

            ' Value of 45 is the - character.
            bValidChar(45) = False

            bValidChar(46) = True
            bValidChar(47) = False

            bValidChar(48) = True
            bValidChar(49) = True
            bValidChar(50) = True
            bValidChar(51) = True
            bValidChar(52) = True
            bValidChar(53) = True
            bValidChar(54) = True
            bValidChar(55) = True
            bValidChar(56) = True
            bValidChar(57) = True

            bValidChar(58) = False
            bValidChar(59) = False
            bValidChar(60) = False
            bValidChar(61) = False
            bValidChar(62) = False
            bValidChar(63) = False
            bValidChar(64) = False

            bValidChar(65) = True
            bValidChar(66) = True
            bValidChar(67) = True
            bValidChar(68) = True
            bValidChar(69) = True

            bValidChar(70) = True
            bValidChar(71) = True
            bValidChar(72) = True
            bValidChar(73) = True
            bValidChar(74) = True

            bValidChar(75) = True
            bValidChar(76) = True
            bValidChar(77) = True
            bValidChar(78) = True
            bValidChar(79) = True

            bValidChar(80) = True
            bValidChar(81) = True
            bValidChar(82) = True
            bValidChar(83) = True
            bValidChar(84) = True

            bValidChar(85) = True
            bValidChar(86) = True
            bValidChar(87) = True
            bValidChar(88) = True
            bValidChar(89) = True

            bValidChar(90) = True
            bValidChar(91) = True

            bValidChar(92) = False
            bValidChar(93) = True

            bValidChar(94) = False
            bValidChar(95) = True
            bValidChar(96) = False
            bValidChar(97) = True

            bValidChar(98) = True
            bValidChar(99) = True
            bValidChar(100) = True
            bValidChar(101) = True
            bValidChar(102) = True
            bValidChar(103) = True
            bValidChar(104) = True
            bValidChar(105) = True
            bValidChar(106) = True
            bValidChar(107) = True

            bValidChar(108) = True
            bValidChar(109) = True
            bValidChar(110) = True
            bValidChar(111) = True
            bValidChar(112) = True
            bValidChar(113) = True
            bValidChar(114) = True
            bValidChar(115) = True
            bValidChar(116) = True
            bValidChar(117) = True

            bValidChar(118) = True
            bValidChar(119) = True
            bValidChar(120) = True
            bValidChar(121) = True
            bValidChar(122) = True

            bValidChar(123) = False
            bValidChar(124) = False
            bValidChar(125) = False
            bValidChar(126) = False
            bValidChar(127) = False

            ' Characters above 127 are not valid.

            For ii = 128 To 255
                bValidChar(ii) = False
            Next ii

        End If

        ' The loop starts at index 0, so every character is looked up. Empty names
        ' return -1.
        For ii = 0 To Name.Length - 1

            ' Asc of the character is the table index, and the first rejected character wins.
            ' "Temp-1" returns 45, while "AB$1" returns -1.
            If (bValidChar(Asc(Name.Chars(ii))) = False) Then

                ' Return the character value if we have a problem
                Return CShort(Asc(Name.Chars(ii)))

            End If

        Next

        ' Return -1 which indicates everything is -- OK.
        Return -1

    End Function

    ' Creates an empty message map with a marker every 128 pixels.
    Public Function NewMessageMap(ByVal MessageSize As Int16) As Bitmap

        ' The width is MessageSize \ 4 + 1 columns and the height is 12 rows. The extra last
        ' column is never painted here.
        Dim bmpMap As New Bitmap(MessageSize \ BitsPerPixel + 1, 12)
        Dim ii As Int16
        Dim jj As Int16

        ' Every column except the last is filled dark gray; MessageSize 2048 gives 513 columns,
        ' with 0 to 511 painted gray.
        For ii = 0 To MessageSize \ BitsPerPixel - 1
            For jj = 0 To 11
                bmpMap.SetPixel(ii, jj, Color.DarkGray)
            Next
        Next

        ' Markers go in every 128th column from 128 onward, on the even rows 0 to 10; for 2048
        ' that means columns 128, 256 and 384.
        For ii = 128 To MessageSize \ BitsPerPixel - 1 Step 128
            For jj = 0 To 10 Step 2
                bmpMap.SetPixel(ii, jj, Color.Black)
            Next
        Next

        Return bmpMap

    End Function

    ' Draws a variable into the message map with a color for its size.
    Public Sub DrawMessage(ByRef MessageMap As Bitmap, ByVal Bitoffset As Int16, ByVal VarSize As Int16, ByVal Trended As Boolean)

        Dim ii As Int16
        Dim jj As Int16
        ' The start column is the bit offset divided by four, so offsets 0 to 3 all map to column
        ' 0.
        Dim nStart As Int16 = Bitoffset \ BitsPerPixel

        ' A size of zero or less draws nothing.
        If VarSize > 0 Then

            ' The span is VarSize \ 4 columns and never fewer than 1. For example, offset 64 with
            ' size 16 covers columns 16 to 19. The caller must keep the span inside the bitmap's
            ' width, or SetPixel throws.
            For ii = nStart To nStart - 1 + IIf(VarSize \ BitsPerPixel = 0, 1, VarSize \ BitsPerPixel)

                ' Sizes 1 and 8 use rows 0–3, 16 uses rows 4–7 and 32 uses rows 8–11, so different
                ' sizes fill different bands. When the variable is trended, the lower two rows of
                ' its band get the second color. Any other size fills all 12 rows with Wheat.
                Select Case VarSize
                    Case 1
                        For jj = 0 To 3
                            MessageMap.SetPixel(ii, jj, IIf(jj > 1 And Trended, Color.Magenta, Color.Red))
                        Next

                    Case 8
                        For jj = 0 To 3
                            MessageMap.SetPixel(ii, jj, IIf(jj > 1 And Trended, Color.DeepPink, Color.Red))
                        Next

                    Case 16
                        For jj = 4 To 7
                            MessageMap.SetPixel(ii, jj, IIf(jj > 5 And Trended, Color.Aquamarine, Color.Cyan))
                        Next

                    Case 32
                        For jj = 8 To 11
                            MessageMap.SetPixel(ii, jj, IIf(jj > 9 And Trended, Color.LightBlue, Color.Blue))
                        Next

                    Case Else
                        For jj = 0 To 11
                            MessageMap.SetPixel(ii, jj, Color.Wheat)
                        Next

                End Select

            Next

        End If

    End Sub

    ' Lays out the message names and their maps on the page.
    Public Sub VerifyMessages(ByRef prbProgress As ProgressBar, ByRef Page As TabPage, ByRef lstEmpty As ListBox, ByRef dicMessages As Dictionary(Of Integer, clsVerifyInfo))

        Dim kvpMessage As KeyValuePair(Of Integer, clsVerifyInfo)
        Dim picMaps(dicMessages.Count - 1) As PictureBox
        Dim lblNames(dicMessages.Count - 1) As Label
        ' Scale labels 0 to 448 in steps of 64 are centred every 128 pixels starting at x=150,
        ' which is the maps' left edge, and sit just above y=80.
        Dim lblScale(8) As Label
        Dim ii As Int16
        Dim nExtra As Int16
        Dim jj As Int16

        ' Scale along the top of the maps.
        For ii = 0 To 7
            lblScale(ii) = New Label
            With lblScale(ii)
                .Height = 16
                .Width = 40
                .Text = CStr(ii * 64)
                .TextAlign = ContentAlignment.TopCenter
                .Left = 150 - .Width \ 2 + 128 * ii
                .Top = 80 - .Height
            End With
            Page.Controls.Add(lblScale(ii))
        Next

        nExtra = 0
        ii = 0

        For Each kvpMessage In dicMessages

            ' Unused messages only get their name added to lstEmpty. Used ones get a 16-pixel row
            ' with a name label and up to two maps beside it.
            If Not kvpMessage.Value.Used Then
                lstEmpty.Items.Add(kvpMessage.Value.Name)
            Else
                lblNames(ii) = New Label
                With lblNames(ii)
                    .Width = 132
                    .Height = 16
                    .BackColor = Color.Transparent
                    .ForeColor = Color.Black
                    .Text = Trim(kvpMessage.Value.Name)
                    ' The row is ii + nExtra, which puts the top at 80 + row × 16. nExtra counts
                    ' the second maps already placed, so each one pushes every later row down by
                    ' one.
                    .Top = 80 + (ii + nExtra) * .Height
                    .Left = 4
                End With
                Page.Controls.Add(lblNames(ii))

                ' ExtraData(0) shares the name's row. ExtraData(1) goes on a new row, for example
                ' y=96 under a first message at y=80, and that message's successor then starts at
                ' y=112.
                For jj = 0 To 1
                    If kvpMessage.Value.ExtraData(jj) IsNot Nothing Then
                        If jj = 1 Then
                            nExtra += 1
                            ' Grows the array so that it has a slot for the extra row.
                            ReDim Preserve picMaps(dicMessages.Count + nExtra)
                        End If

                        picMaps(ii + nExtra) = New PictureBox
                        With picMaps(ii + nExtra)
                            .Image = CType(kvpMessage.Value.ExtraData(jj), Image)
                            .Height = lblNames(ii).Height
                            .Width = 1024
                            .Top = 80 + (ii + nExtra) * lblNames(ii).Height
                            .Left = 150
                            .BorderStyle = BorderStyle.Fixed3D
                        End With
                        Page.Controls.Add(picMaps(ii + nExtra))
                    End If
                Next

                ii += 1
                ' Moves the bar from 80 toward 90 in proportion to the used messages placed,
                ' counted against all messages. With 4 messages, the second used one sets 85. The
                ' bar's range must include these values.
                prbProgress.Value = CInt(80 + 10 * (ii / dicMessages.Count))
                ' Lets the form repaint and process input between messages.
                Application.DoEvents()
            End If

        Next

    End Sub

    ' Calculates the raw and reduced trend file sizes.
    Public Function TrendFileSizes(ByVal sConn As String, ByVal TrendbyteCount As Integer, ByRef RawTrendFileSize As Long, ByRef ReducedTrendFileSize As Long) As Integer

        Dim dRawHours As Double
        Dim dReducedHours As Double
        Dim dRawSampleRate As Double
        Dim dReducedSampleRate As Double
        Dim dRawBlockSamples As Double
        Dim dReducedBlockSamples As Double
        Dim nRawBlockCount As Integer
        Dim nReducedBlockCount As Integer
        Dim dBlocks As Double

        ' A non-empty connection string reads the first Trends row; otherwise the fixed defaults
        ' below are used.
        If sConn.Length > 0 Then
            ' The reader is disposed at End Using, even if a read or a conversion throws.
            Using rdrTrends As SqlDataReader = ADOSupport.ExecuteSQLWithReturn("Select * from Trends", sConn, 30)

            If rdrTrends.Read() Then
                dRawHours = CDbl(rdrTrends("RawHours"))
                dReducedHours = CDbl(rdrTrends("ReducedHours"))
                dRawSampleRate = CDbl(rdrTrends("RawSampleRateMs"))
                dReducedSampleRate = CDbl(rdrTrends("ReducedSampleRate"))
                dRawBlockSamples = CDbl(rdrTrends("RawBlockSampleCount"))
                dReducedBlockSamples = CDbl(rdrTrends("ReducedBlockSampleCount"))
                nRawBlockCount = CInt(rdrTrends("RawBlockCount"))
                nReducedBlockCount = CInt(rdrTrends("ReducedBlockCount"))
            End If
            End Using
        Else
            dRawHours = 200
            dReducedHours = 1500
            dRawSampleRate = 20
            dReducedSampleRate = 50
            dRawBlockSamples = 1500
            dReducedBlockSamples = 60
            nRawBlockCount = 2
            nReducedBlockCount = 2
        End If

        ' Blocks = hours × 3,600,000 ms / (samples per block × ms per sample), and size = blocks ×
        ' samples per block × bytes per sample. With the defaults and 10 trend bytes, that is
        ' 24,000 blocks and 360,000,000 bytes.
        dBlocks = dRawHours * 3600000 / (dRawBlockSamples * dRawSampleRate)
        RawTrendFileSize = CLng(dBlocks * dRawBlockSamples * TrendbyteCount)

        ' A reduced sample covers raw rate × reduced rate ms, which is 1,000 ms with the defaults.
        ' With 10 trend bytes, that gives 90,000 blocks and a reduced size of 54,000,000.
        dBlocks = dReducedHours * 3600000 / (dReducedBlockSamples * dRawSampleRate * dReducedSampleRate)
        ReducedTrendFileSize = CLng(dBlocks * dReducedBlockSamples * TrendbyteCount)

        ' The sizes are returned only through the ByRef arguments; the return value is always 0.
        Return 0

    End Function

End Module
