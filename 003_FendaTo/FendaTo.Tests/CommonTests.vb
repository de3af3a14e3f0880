Imports FendaToCommon
Imports FendaToCommon.CommonGlobal
Imports Microsoft.Win32

''' <summary>The conversion, bit, colour, expression, registry and hash rules the editor's screens rest on.</summary>
Public Class CommonTests

    <Fact>
    Public Sub GetCleanValues_GiveEmptyValuesForNull()
        ' Both DBNull and Nothing read as empty text. ID values use -1 for "no value", while other
        ' numbers read as 0 and flags as False.
        Assert.Equal("", ADOSupport.GetCleanValue(DBNull.Value))
        Assert.Equal("", ADOSupport.GetCleanValue(Nothing))
        Assert.Equal(-1, ADOSupport.GetCleanIDValue(DBNull.Value))
        Assert.Equal(0, ADOSupport.GetCleanIntegerValue(DBNull.Value))
        Assert.Equal(0.0F, ADOSupport.GetCleanSingleValue(DBNull.Value))
        Assert.False(ADOSupport.GetCleanBooleanValue(DBNull.Value))
        Assert.False(ADOSupport.GetCleanBooleanValueFromString(DBNull.Value))
    End Sub

    <Fact>
    Public Sub GetCleanValues_ConvertText()
        ' Text is converted to each target type. "65535" is the UShort maximum, and 3000000000 is
        ' above Integer's range, so it needs the Long reader.
        Assert.Equal(CByte(12), ADOSupport.GetCleanByteValue("12"))
        Assert.Equal(CShort(-5), ADOSupport.GetCleanShortValue("-5"))
        Assert.Equal(CUShort(65535), ADOSupport.GetCleanUShortValue("65535"))
        Assert.Equal(3000000000L, ADOSupport.GetCleanLongValue("3000000000"))
        ' Empty text gives the same results as a null value: 0 for integers and -1 for IDs.
        Assert.Equal(0, ADOSupport.GetCleanIntegerValue(""))
        Assert.Equal(-1, ADOSupport.GetCleanIDValue(""))
        Assert.True(ADOSupport.GetCleanBooleanValue("True"))
        ' A value that is no number fails, so the Info import leaves its slot at zero.
        Assert.ThrowsAny(Of InvalidCastException)(Function() ADOSupport.GetCleanByteValue("abc"))
        ' 300 is above Byte's 0 to 255 range, so the conversion throws instead of wrapping around.
        Assert.ThrowsAny(Of OverflowException)(Function() ADOSupport.GetCleanByteValue("300"))
    End Sub

    ''' <summary>
    ''' Lower-case "yes" and a "1" padded with spaces still count as true. "F", "N" and empty text
    ''' give False.
    ''' </summary>
    <Theory>
    <InlineData("T", True)>
    <InlineData("yes", True)>
    <InlineData(" 1 ", True)>
    <InlineData("F", False)>
    <InlineData("N", False)>
    <InlineData("", False)>
    Public Sub GetCleanBooleanValueFromString_ReadsFlagText(ByVal sValue As String, ByVal bExpected As Boolean)
        Assert.Equal(bExpected, ADOSupport.GetCleanBooleanValueFromString(sValue))
    End Sub

    <Fact>
    Public Sub SetBitAndClearBit_ChangeOnlyThatBit()
        ' &H5 is binary 101 and bits count from 0. Setting bit 4 adds &H10 to give &H15. Setting
        ' the already-set bit 2 changes nothing. Clearing bit 2 leaves &H1, and clearing the unset
        ' bit 1 is a no-op.
        Assert.Equal(&H15, SetBit(&H5, 4))
        Assert.Equal(&H5, SetBit(&H5, 2))
        Assert.Equal(&H1, ClearBit(&H5, 2))
        Assert.Equal(&H5, ClearBit(&H5, 1))
        ' Bit 31 is the sign bit, so setting it on 1 gives a negative number rather than an
        ' overflow, and clearing it restores 1.
        Assert.Equal(Integer.MinValue Or 1, SetBit(1, 31))
        Assert.Equal(1, ClearBit(Integer.MinValue Or 1, 31))
    End Sub

    <Theory>
    <InlineData("Red")>
    <InlineData("Lime")>
    <InlineData("Control")>
    <InlineData("ControlText")>
    Public Sub NamedColours_KeepTheirName(ByVal sName As String)
        ' Named colours, including the system colours Control and ControlText, are written back as
        ' their name rather than as components.
        Dim oColor As Color = DeSerializeColor(sName)
        Assert.Equal(Color.FromName(sName).ToArgb(), oColor.ToArgb())
        Assert.Equal(sName, SerializeColor(oColor))
    End Sub

    <Fact>
    Public Sub OtherColours_RoundTripByComponents()
        ' Unnamed colours, including half-transparent and fully transparent ones, give text that
        ' reads back to the same ARGB. Serializing that text again returns it unchanged.
        For Each oColor As Color In {Color.FromArgb(255, 1, 2, 3), Color.FromArgb(128, 10, 20, 30), Color.FromArgb(0, 0, 0, 0)}
            Dim sText As String = SerializeColor(oColor)
            Assert.Equal(oColor.ToArgb(), DeSerializeColor(sText).ToArgb())
            Assert.Equal(sText, SerializeColor(sText))
        Next
        ' An opaque colour built from RGB is written as three components with no alpha. An empty
        ' colour or empty text gives "", and an unknown name reads back as Color.Empty.
        Assert.Equal("1, 2, 3", SerializeColor(Color.FromArgb(1, 2, 3)))
        Assert.Equal("", SerializeColor(Color.Empty))
        Assert.Equal("", SerializeColor(""))
        Assert.True(DeSerializeColor("").IsEmpty)
        Assert.True(DeSerializeColor("NoSuchColour").IsEmpty)
    End Sub

    <Fact>
    Public Sub Parser_ReturnsTheIdsOfAnExpression()
        ' As the overview verify builds it: %p and %s already replaced by the section's prefix and suffix.
        Dim oParser As New Parser("(Line1.Speed[2] + $Offset_3) * 2.5 >= ABS(Line1.Ref - 1E3) And Not Motor1.Running Or Line1.Speed[2] <> ""x""")
        Assert.Equal(ParseResultEnum.Success, oParser.Parse())
        ' Only identifiers are returned: dotted names with an index, and names starting with $.
        ' Numbers such as 1E3, the string "x", the ABS function and the And, Not and Or keywords
        ' are left out. The repeated Line1.Speed[2] appears once, in order of first appearance.
        Assert.Equal(New String() {"Line1.Speed[2]", "$Offset_3", "Line1.Ref", "Motor1.Running"}, oParser.GetIds().ToArray())
    End Sub

    <Theory>
    <InlineData("", ParseResultEnum.EmptyExpression)>
    <InlineData("A + (B * 2", ParseResultEnum.UnbalancedParentheses)>
    <InlineData("A + B)", ParseResultEnum.UnbalancedParentheses)>
    <InlineData("A + ", ParseResultEnum.SyntaxError)>
    <InlineData("A B", ParseResultEnum.SyntaxError)>
    <InlineData("A And Or B", ParseResultEnum.SyntaxError)>
    <InlineData("A + %p", ParseResultEnum.InvalidCharacter)>
    Public Sub Parser_RejectsBadExpressions(ByVal sExpression As String, ByVal eExpected As ParseResultEnum)
        Dim oParser As New Parser(sExpression)
        Assert.Equal(eExpected, oParser.Parse())
        Assert.Empty(oParser.GetIds())
    End Sub

    <Fact>
    Public Sub UserRegistry_RoundTripWithDefaults()
        ' A new GUID key on each run keeps values left by earlier runs from being read.
        Dim sKey As String = "UHMI\Tests\" & Guid.NewGuid().ToString("N")
        Try
            ' While the value is missing, the supplied default comes back with its own type,
            ' Integer or String, for the same value name.
            Assert.Equal(7, RegistryFunctions.GetUserRegistryValue(sKey, "Width", 7, False))
            Assert.Equal("x", RegistryFunctions.GetUserRegistryValue(sKey, "Width", "x", False))
            RegistryFunctions.SetUserRegistryValue(sKey, "Width", 640)
            RegistryFunctions.SetUserRegistryValue(sKey, "LastConnectionString", "Data Source=a;Initial Catalog=b")
            ' Once written, the stored value wins over the default.
            Assert.Equal(640, RegistryFunctions.GetUserRegistryValue(sKey, "Width", 7, False))
            Assert.Equal("Data Source=a;Initial Catalog=b", RegistryFunctions.GetUserRegistryValue(sKey, "LastConnectionString", "", False))
            ' bWriteDefault stores a missing value, so a later read with another default gets the first.
            Assert.Equal(1, RegistryFunctions.GetUserRegistryValue(sKey, "FirstStart", 1, True))
            Assert.Equal(1, RegistryFunctions.GetUserRegistryValue(sKey, "FirstStart", 0, False))
        Finally
            ' The cleanup path shows the helpers keep these keys under Software\FendaTo in the
            ' current user hive. Passing False avoids an exception if the key was never created.
            Registry.CurrentUser.DeleteSubKeyTree("Software\FendaTo\" & sKey, False)
        End Try
    End Sub

    <Fact>
    Public Sub MD5Hash_IsLowerCaseHex()
        Dim oEncryption As New Security.Encryption()
        ' Each digest is 32 lower-case hex digits. The input with non-ASCII letters pins down
        ' which text encoding is hashed.
        Assert.Equal("c21f969b5f03d33d43e04f8f136e7682", oEncryption.MD5Hash("default"))
        Assert.Equal("49c5f675b49037b6044b803ac9d1a6d7", oEncryption.MD5Hash("Grüße"))
    End Sub

End Class
