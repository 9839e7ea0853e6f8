Public Class modMD5Tests

    <Fact>
    Public Sub md5_ppc_gives_upper_case_digest()
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", modMD5.md5_PPC("abc"))
    End Sub

    <Fact>
    Public Sub md5_16_gives_words_b_and_c()
        Assert.Equal("3CD24FB0D6963F7D", CStr(modMD5.md5_16("abc")))
    End Sub

    ' 55 characters leave room for the marker and length in one block; 56 need a second block.
    <Theory>
    <InlineData(55)>
    <InlineData(56)>
    Public Sub padding_matches_framework_md5(lmessagelength As Integer)
        Dim smessage As String = New String("a"c, lmessagelength)
        Assert.Equal(Convert.ToHexString(MD5.HashData(Text.Encoding.ASCII.GetBytes(smessage))), modMD5.md5_PPC(smessage))
    End Sub

    ' Characters above 127 go through Asc and the ANSI code page, so é is the byte E9.
    <Fact>
    Public Sub accented_character_packs_as_one_ansi_byte()
        Assert.Equal("961F50F6282239D09E48F812C1CA7276", modMD5.md5_PPC("café"))
        Assert.Equal("282239D09E48F812", CStr(modMD5.md5_16("café")))
    End Sub

End Class
