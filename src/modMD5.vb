' Common code for MD5 functions.

Public NotInheritable Class modMD5

    ''' <summary>
    ''' Used in converttowordarray's word-count formula, where 8 \ 64 and 4 * 4 give the 64-byte
    ''' block size and the 16 words per block; it is also the byte stride in wordtohex.
    ''' </summary>
    Private Const bits_to_a_byte As Short = 8
    Private Const bytes_to_a_word As Short = 4
    Private Const bits_to_a_word As Short = 32

    ''' <summary>
    ''' Mask table: slot k holds a value with the low k+1 bits set (slot 7 is 255, slot 30 is
    ''' &amp;H7FFFFFFF). It is shared by every call and is filled by md5_PPC or md5_16 before any
    ''' shift helper reads it.
    ''' </summary>
    Private Shared m_lonbits(30) As Object

    ''' <summary>
    ''' Power table: slot k holds 2 to the k for k from 0 to 30. Multiplying or integer-dividing by
    ''' a slot shifts a value without touching the sign bit. It is filled by the public entry points
    ''' together with m_lonbits.
    ''' </summary>
    Private Shared m_l2power(30) As Object

    ' Asc packs a character above 127 through the ANSI code page, which .NET knows only once
    ' this provider is registered.
    Shared Sub New()
        System.Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance)
    End Sub

    ' These are the bitwise manipulation routines.

    Private Shared Function lshift(ByRef lvalue As Object, ByRef ishiftbits As Object) As Object
        ' A shift of 0 returns the input unchanged, so the table lookups below only ever see
        ' counts from 1 to 30.
        If ishiftbits = 0 Then
            lshift = lvalue
            Return lshift
        Else
            ' A shift of 31 keeps only bit 0, which moves into the sign bit. The general path
            ' cannot do this because it would need the mask for 0 bits.
            If ishiftbits = 31 Then
                If lvalue And 1 Then
                    lshift = &H80000000
                Else
                    lshift = 0
                End If
                Return lshift
            Else
                If (ishiftbits < 0) Or (ishiftbits > 31) Then
                    ' Counts outside 0 to 31 raise runtime error 6, so execution never reaches the
                    ' table reads with a bad index.
                    Err.Raise(6) ' Error - bad parameters
                End If
            End If
        End If

        ' Tests the bit that will land in bit 31. When it is set, the mask keeps only bits 0 to
        ' 30-n, the multiply moves them up by n, and the sign bit is ORed in separately so the
        ' multiply cannot overflow. For example, &H18000000 shifted by 4 keeps 0 and yields
        ' &H80000000, the low 32 bits of the true shift.
        If (lvalue And m_l2power(31 - ishiftbits)) Then
            lshift = ((lvalue And m_lonbits(31 - (ishiftbits + 1))) * m_l2power(ishiftbits)) Or &H80000000
        Else
            ' When the landing bit is clear, the wider mask keeps bits 0 to 31-n. Bit 31-n is
            ' zero, so the product stays below 2^31 and needs no sign handling.
            lshift = ((lvalue And m_lonbits(31 - ishiftbits)) * m_l2power(ishiftbits))
        End If
        Return lshift
    End Function ' lshift


    ''' <summary>
    ''' Logical (zero-filling) right shift on a signed 32-bit pattern. Integer division alone would
    ''' drag the sign along, so bit 31 is handled separately.
    ''' </summary>
    Private Shared Function rshift(ByRef lvalue As Object, ByRef ishiftbits As Object) As Object
        If ishiftbits = 0 Then
            rshift = lvalue
            Return rshift
        Else
            If ishiftbits = 31 Then
                ' A shift of 31 leaves only the old sign bit, now in bit 0.
                If lvalue And &H80000000 Then
                    rshift = 1
                Else
                    rshift = 0
                End If
                Return rshift
            Else
                If (ishiftbits < 0) Or (ishiftbits > 31) Then
                    Err.Raise(6) ' Error - bad parameters
                End If
            End If
        End If

        ' Clears the sign bit so the integer division acts as a logical shift. Bit 0 is also
        ' cleared, but it would fall off anyway since the count is at least 1 here.
        rshift = (lvalue And &H7FFFFFFE) \ m_l2power(ishiftbits)

        If lvalue And &H80000000 Then
            ' Puts the old sign bit back at bit 31-n. &H40000000 \ 2^(n-1) equals 2^(31-n); for n
            ' = 8 that is &H00800000, bit 23.
            rshift = (rshift Or (&H40000000 \ m_l2power(ishiftbits - 1)))
        End If
    End Function ' rshift

    ' Rotate long left by ishiftbits bits.
    Private Shared Function rotateleft(ByRef lvalue As Object, ByRef ishiftbits As Object) As Object
        ' The two halves occupy disjoint bits, so OR joins them. MD5 only passes counts from 4 to
        ' 23, so both helper calls stay in their valid range.
        rotateleft = (lshift(lvalue, ishiftbits) Or rshift(lvalue, (bits_to_a_word - ishiftbits)))
    End Function ' rotateleft


    ' Do basic MD5 arithmetic on longs, ignoring overflow.

    Private Shared Function addunsigned(ByRef lx As Object, ByRef ly As Object) As Object
        ' Adds modulo 2^32 using 32-bit signed arithmetic that must never overflow. Bits 30 and 31
        ' of both operands are set aside, the low 30 bits are summed, and the top two bits are
        ' rebuilt with XOR. Any carry out of bit 31 is dropped.
        Dim lx4 As Object
        Dim ly4 As Object
        Dim lx8 As Object
        Dim ly8 As Object
        Dim lresult As Object
        lx8 = lx And &H80000000
        ly8 = ly And &H80000000
        lx4 = lx And &H40000000
        ly4 = ly And &H40000000
        ' Each masked operand is at most &H3FFFFFFF, so the sum fits in 31 bits. Its bit 30 is the
        ' carry out of the low 30 bits.
        lresult = (lx And &H3FFFFFFF) + (ly And &H3FFFFFFF)

        ' Both bit 30s are set: they add to 0 at bit 30 and carry into bit 31. Bit 30 of lresult
        ' already holds the low carry, so only bit 31 is flipped. For example, &H40000000 +
        ' &H40000000 gives &H80000000.
        If lx4 And ly4 Then
            lresult = lresult Xor &H80000000 Xor lx8 Xor ly8
        ElseIf lx4 Or ly4 Then
            ' Exactly one bit 30 is set. If the low sum also carried into bit 30, that bit becomes
            ' 0 and carries into bit 31 (XOR &HC0000000). Otherwise bit 30 simply becomes 1.
            If lresult And &H40000000 Then
                lresult = lresult Xor &HC0000000 Xor lx8 Xor ly8
            Else
                lresult = lresult Xor &H40000000 Xor lx8 Xor ly8
            End If
        Else
            ' Neither bit 30 is set, so the low-part carry already sits correctly in bit 30 and
            ' only the sign bits are XORed in.
            lresult = lresult Xor lx8 Xor ly8
        End If
        addunsigned = lresult
    End Function ' addunsigned

    ' The four auxiliary MD5 functions. These work on the
    ' bit patterns of the longs.

    Private Shared Function md5_f(ByRef x As Object, ByRef y As Object, ByRef z As Object) As Object
        ' Bitwise select: takes y where x has a 1 bit and z where x has a 0 bit.
        md5_f = ((x And y) Or ((Not x) And z))
    End Function ' md5_f
    Private Shared Function md5_g(ByRef x As Object, ByRef y As Object, ByRef z As Object) As Object
        ' Bitwise select driven by z: x where z is 1, y where z is 0.
        md5_g = ((x And z) Or (y And (Not z)))
    End Function ' md5_g
    Private Shared Function md5_h(ByRef x As Object, ByRef y As Object, ByRef z As Object) As Object
        ' Bitwise parity of the three words.
        md5_h = (x Xor y Xor z)
    End Function ' md5_h
    Private Shared Function md5_i(ByRef x As Object, ByRef y As Object, ByRef z As Object) As Object
        ' Not complements all 32 bits of the pattern before the OR and XOR.
        md5_i = (y Xor (x Or (Not z)))
    End Function ' md5_i

    ''' <summary>
    ''' One MD5 step: a becomes b + rotl(a + f(b,c,d) + x + ac, s), with every add taken modulo
    ''' 2^32. The words are passed ByRef, so rotating the argument order in the caller chooses which
    ''' word this step overwrites.
    ''' </summary>
    Private Shared Sub md5_ff(ByRef a As Object, ByRef b As Object, ByRef c As Object, ByRef d As Object, ByRef x As Object, ByRef s As Object, ByRef ac As Object)
        a = addunsigned(a, addunsigned(addunsigned(md5_f(b, c, d), x), ac))
        a = rotateleft(a, s)
        a = addunsigned(a, b)
    End Sub
    ''' <summary>
    ''' Same step shape as md5_ff, but using md5_g as the mixing function.
    ''' </summary>
    Private Shared Sub md5_gg(ByRef a As Object, ByRef b As Object, ByRef c As Object, ByRef d As Object, ByRef x As Object, ByRef s As Object, ByRef ac As Object)
        a = addunsigned(a, addunsigned(addunsigned(md5_g(b, c, d), x), ac))
        a = rotateleft(a, s)
        a = addunsigned(a, b)
    End Sub
    ''' <summary>
    ''' Same step shape, using the parity function md5_h.
    ''' </summary>
    Private Shared Sub md5_hh(ByRef a As Object, ByRef b As Object, ByRef c As Object, ByRef d As Object, ByRef x As Object, ByRef s As Object, ByRef ac As Object)
        a = addunsigned(a, addunsigned(addunsigned(md5_h(b, c, d), x), ac))
        a = rotateleft(a, s)
        a = addunsigned(a, b)
    End Sub
    ''' <summary>
    ''' Same step shape, using md5_i.
    ''' </summary>
    Private Shared Sub md5_ii(ByRef a As Object, ByRef b As Object, ByRef c As Object, ByRef d As Object, ByRef x As Object, ByRef s As Object, ByRef ac As Object)
        a = addunsigned(a, addunsigned(addunsigned(md5_i(b, c, d), x), ac))
        a = rotateleft(a, s)
        a = addunsigned(a, b)
    End Sub

    ' Take the string, and convert to words.
    ' Pad the string here too.

    Private Shared Function converttowordarray(ByRef smessage As Object) As Object

        Dim lmessagelength As Object
        Dim lnumberofwords As Object
        Dim lwordarray() As Object
        Dim lbyteposition As Object
        Dim lbytecount As Object
        Dim lwordcount As Object

        ' Len counts characters. Each character becomes one byte through Asc, so the bit length
        ' appended below is 8 times this count.
        lmessagelength = Len(smessage)

        ' number of words we'll need here... This is 16 at a Minimum
        ' as we have to have 448 bits + 64 bits = 512 bits minimum.

        lnumberofwords = (((lmessagelength + bits_to_a_byte) \ (bits_to_a_byte * bits_to_a_byte)) + 1) * (bytes_to_a_word * bytes_to_a_word)

        ' Elements start as Nothing, and the OR below merges into whatever the slot already holds.
        ReDim lwordarray(lnumberofwords - 1)

        lbyteposition = 0
        lbytecount = 0

        Do While lbytecount < lmessagelength
            lwordcount = lbytecount \ bytes_to_a_word
            ' Bytes are packed little-endian: byte k of the message lands in word k \ 4 at bit (k
            ' Mod 4) * 8. The third character (k = 2) therefore goes to word 0, bits 16 to 23.
            lbyteposition = (lbytecount Mod bytes_to_a_word) * bits_to_a_byte

            lwordarray(lwordcount) = lwordarray(lwordcount) Or lshift(Asc(Mid(smessage, lbytecount + 1, 1)), lbyteposition)

            lbytecount = lbytecount + 1

        Loop

        ' After the loop lbytecount equals the message length, so the marker goes in the byte slot
        ' right after the last character. For a 3-character message that is word 0, bit 24.
        lwordcount = lbytecount \ bytes_to_a_word
        lbyteposition = (lbytecount Mod bytes_to_a_word) * bits_to_a_byte

        ' Add padding marker bit (all other bits zero).

        lwordarray(lwordcount) = lwordarray(lwordcount) Or lshift(&H80S, lbyteposition)

        ' Append bit length of message (in bits, not bytes).

        lwordarray(lnumberofwords - 2) = lshift(lmessagelength, 3)

        ' The second-to-last word holds the low 32 bits of the bit count (length * 8). This word
        ' holds the bits shifted out, length \ 2^29, which is 0 for any length under 2^29
        ' characters. A 1,000-character message stores 8000 and 0.
        lwordarray(lnumberofwords - 1) = rshift(lmessagelength, 29)

        converttowordarray = lwordarray
    End Function ' converttowordarray

    ''' <summary>
    ''' Emits the word's four bytes least significant first, each as two hex digits. The pattern
    ''' &amp;H12345678 becomes "78563412", which is the MD5 digest byte order.
    ''' </summary>
    Private Shared Function wordtohex(ByRef lvalue As Object) As String
        Dim lbytevalue As Object
        Dim lcount As Object
        Dim lbytelocation As Object
        Dim ctmp As String = ""

        For lcount = 0 To 3
            lbytelocation = lcount * bits_to_a_byte
            ' Mask slot 7 is 255, so each pass isolates one byte after a logical shift of 0, 8, 16
            ' or 24 bits.
            lbytevalue = (rshift(lvalue, lbytelocation) And m_lonbits(bits_to_a_byte - 1))
            ' Hex drops leading zeros, so prefixing "0" and keeping the right two characters pads
            ' single-digit bytes (5 becomes "05").
            ctmp = ctmp & Right("0" & Hex(lbytevalue), 2)
        Next
        wordtohex = ctmp
    End Function ' wordtohex

    ''' <summary>
    ''' Returns the full 32-character uppercase hex MD5 of the string's ANSI bytes. It first refills
    ''' the shared shift tables, then pads the message into 16-word blocks, runs the 64 steps per
    ''' block, and finally concatenates a, b, c and d.
    ''' </summary>
    Public Shared Function md5_PPC(ByRef smessage As String) As String
        Dim a As Object
        Dim b As Object
        Dim c As Object
        Dim d As Object
        Dim x() As Object

        ' The tables must be filled before converttowordarray runs, since its lshift and rshift
        ' calls index them.
        m_lonbits(0) = 1
        m_lonbits(1) = 3
        m_lonbits(2) = 7
        m_lonbits(3) = 15
        m_lonbits(4) = 31
        m_lonbits(5) = 63
        m_lonbits(6) = 127
        m_lonbits(7) = 255
        m_lonbits(8) = 511
        m_lonbits(9) = 1023
        m_lonbits(10) = 2047
        m_lonbits(11) = 4095
        m_lonbits(12) = 8191
        m_lonbits(13) = 16383
        m_lonbits(14) = 32767
        m_lonbits(15) = 65535
        m_lonbits(16) = 131071
        m_lonbits(17) = 262143
        m_lonbits(18) = 524287
        m_lonbits(19) = 1048575
        m_lonbits(20) = 2097151
        m_lonbits(21) = 4194303
        m_lonbits(22) = 8388607
        m_lonbits(23) = 16777215
        m_lonbits(24) = 33554431
        m_lonbits(25) = 67108863
        m_lonbits(26) = 134217727
        m_lonbits(27) = 268435455
        m_lonbits(28) = 536870911
        m_lonbits(29) = 1073741823
        m_lonbits(30) = &H7FFFFFFF

        m_l2power(0) = 1
        m_l2power(1) = 2
        m_l2power(2) = 4
        m_l2power(3) = 8
        m_l2power(4) = 16
        m_l2power(5) = 32
        m_l2power(6) = 64
        m_l2power(7) = 128
        m_l2power(8) = 256
        m_l2power(9) = 512
        m_l2power(10) = 1024
        m_l2power(11) = 2048
        m_l2power(12) = 4096
        m_l2power(13) = 8192
        m_l2power(14) = 16384
        m_l2power(15) = 32768
        m_l2power(16) = 65536
        m_l2power(17) = 131072
        m_l2power(18) = 262144
        m_l2power(19) = 524288
        m_l2power(20) = 1048576
        m_l2power(21) = 2097152
        m_l2power(22) = 4194304
        m_l2power(23) = 8388608
        m_l2power(24) = 16777216
        m_l2power(25) = 33554432
        m_l2power(26) = 67108864
        m_l2power(27) = 134217728
        m_l2power(28) = 268435456
        m_l2power(29) = 536870912
        m_l2power(30) = 1073741824

        Dim aa As Object
        Dim bb As Object
        Dim cc As Object
        Dim dd As Object

        'initialize
        x = converttowordarray(smessage)

        ' Initialise variables:
        a = &H67452301
        b = &HEFCDAB89
        c = &H98BADCFE
        d = &H10325476
        Dim i As Object
        ' UBound(x) is always 16k - 1, so i visits 0, 16, 32 and so on, and each pass reads
        ' exactly one 16-word block.
        For i = 0 To UBound(x) Step 16
            ' Saves the chaining values so the block's output can be added back onto them after
            ' the 64 steps.
            aa = a
            bb = b
            cc = c
            dd = d

            ' Round 1 reads the block words in order 0 to 15 with shifts 7, 12, 17 and 22. Each
            ' call rotates the argument order so the next word in a, d, c, b order is updated.
            md5_ff(a, b, c, d, x(i + 0), 7S, &HD76AA478)
            md5_ff(d, a, b, c, x(i + 1), 12S, &HE8C7B756)
            md5_ff(c, d, a, b, x(i + 2), 17S, &H242070DB)
            md5_ff(b, c, d, a, x(i + 3), 22S, &HC1BDCEEE)
            md5_ff(a, b, c, d, x(i + 4), 7S, &HF57C0FAF)
            md5_ff(d, a, b, c, x(i + 5), 12S, &H4787C62A)
            md5_ff(c, d, a, b, x(i + 6), 17S, &HA8304613)
            md5_ff(b, c, d, a, x(i + 7), 22S, &HFD469501)
            md5_ff(a, b, c, d, x(i + 8), 7S, &H698098D8)
            md5_ff(d, a, b, c, x(i + 9), 12S, &H8B44F7AF)
            md5_ff(c, d, a, b, x(i + 10), 17S, &HFFFF5BB1)
            md5_ff(b, c, d, a, x(i + 11), 22S, &H895CD7BE)
            md5_ff(a, b, c, d, x(i + 12), 7S, &H6B901122)
            md5_ff(d, a, b, c, x(i + 13), 12S, &HFD987193)
            md5_ff(c, d, a, b, x(i + 14), 17S, &HA679438E)
            md5_ff(b, c, d, a, x(i + 15), 22S, &H49B40821)
            ' Round 2 reads words starting at 1 and stepping by 5 modulo 16 (1, 6, 11, 0, ...),
            ' with shifts 5, 9, 14 and 20.
            md5_gg(a, b, c, d, x(i + 1), 5S, &HF61E2562)
            md5_gg(d, a, b, c, x(i + 6), 9S, &HC040B340)
            md5_gg(c, d, a, b, x(i + 11), 14S, &H265E5A51)
            md5_gg(b, c, d, a, x(i + 0), 20S, &HE9B6C7AA)
            md5_gg(a, b, c, d, x(i + 5), 5S, &HD62F105D)
            md5_gg(d, a, b, c, x(i + 10), 9S, &H2441453)
            md5_gg(c, d, a, b, x(i + 15), 14S, &HD8A1E681)
            md5_gg(b, c, d, a, x(i + 4), 20S, &HE7D3FBC8)
            md5_gg(a, b, c, d, x(i + 9), 5S, &H21E1CDE6)
            md5_gg(d, a, b, c, x(i + 14), 9S, &HC33707D6)
            md5_gg(c, d, a, b, x(i + 3), 14S, &HF4D50D87)
            md5_gg(b, c, d, a, x(i + 8), 20S, &H455A14ED)
            md5_gg(a, b, c, d, x(i + 13), 5S, &HA9E3E905)
            md5_gg(d, a, b, c, x(i + 2), 9S, &HFCEFA3F8)
            md5_gg(c, d, a, b, x(i + 7), 14S, &H676F02D9)
            md5_gg(b, c, d, a, x(i + 12), 20S, &H8D2A4C8A)
            ' Round 3 starts at word 5 and steps by 3 modulo 16 (5, 8, 11, 14, 1, ...), with
            ' shifts 4, 11, 16 and 23.
            md5_hh(a, b, c, d, x(i + 5), 4S, &HFFFA3942)
            md5_hh(d, a, b, c, x(i + 8), 11S, &H8771F681)
            md5_hh(c, d, a, b, x(i + 11), 16S, &H6D9D6122)
            md5_hh(b, c, d, a, x(i + 14), 23S, &HFDE5380C)
            md5_hh(a, b, c, d, x(i + 1), 4S, &HA4BEEA44)
            md5_hh(d, a, b, c, x(i + 4), 11S, &H4BDECFA9)
            md5_hh(c, d, a, b, x(i + 7), 16S, &HF6BB4B60)
            md5_hh(b, c, d, a, x(i + 10), 23S, &HBEBFBC70)
            md5_hh(a, b, c, d, x(i + 13), 4S, &H289B7EC6)
            md5_hh(d, a, b, c, x(i + 0), 11S, &HEAA127FA)
            md5_hh(c, d, a, b, x(i + 3), 16S, &HD4EF3085)
            md5_hh(b, c, d, a, x(i + 6), 23S, &H4881D05)
            md5_hh(a, b, c, d, x(i + 9), 4S, &HD9D4D039)
            md5_hh(d, a, b, c, x(i + 12), 11S, &HE6DB99E5)
            md5_hh(c, d, a, b, x(i + 15), 16S, &H1FA27CF8)
            md5_hh(b, c, d, a, x(i + 2), 23S, &HC4AC5665)
            ' Round 4 starts at word 0 and steps by 7 modulo 16 (0, 7, 14, 5, ...), with shifts 6,
            ' 10, 15 and 21.
            md5_ii(a, b, c, d, x(i + 0), 6S, &HF4292244)
            md5_ii(d, a, b, c, x(i + 7), 10S, &H432AFF97)
            md5_ii(c, d, a, b, x(i + 14), 15S, &HAB9423A7)
            md5_ii(b, c, d, a, x(i + 5), 21S, &HFC93A039)
            md5_ii(a, b, c, d, x(i + 12), 6S, &H655B59C3)
            md5_ii(d, a, b, c, x(i + 3), 10S, &H8F0CCC92)
            md5_ii(c, d, a, b, x(i + 10), 15S, &HFFEFF47D)
            md5_ii(b, c, d, a, x(i + 1), 21S, &H85845DD1)
            md5_ii(a, b, c, d, x(i + 8), 6S, &H6FA87E4F)
            md5_ii(d, a, b, c, x(i + 15), 10S, &HFE2CE6E0)
            md5_ii(c, d, a, b, x(i + 6), 15S, &HA3014314)
            md5_ii(b, c, d, a, x(i + 13), 21S, &H4E0811A1)
            md5_ii(a, b, c, d, x(i + 4), 6S, &HF7537E82)
            md5_ii(d, a, b, c, x(i + 11), 10S, &HBD3AF235)
            md5_ii(c, d, a, b, x(i + 2), 15S, &H2AD7D2BB)
            md5_ii(b, c, d, a, x(i + 9), 21S, &HEB86D391)

            ' Adds the saved values back modulo 2^32, so each block's result feeds the next block
            ' as its starting state.
            a = addunsigned(a, aa)
            b = addunsigned(b, bb)
            c = addunsigned(c, cc)
            d = addunsigned(d, dd)
        Next i


        ' Each word becomes 8 hex characters in little-endian byte order, giving 32 in total.
        ' UCase turns Hex's digits into capitals.
        md5_PPC = UCase(wordtohex(a) & wordtohex(b) & wordtohex(c) & wordtohex(d))

    End Function ' md5_ppc

    ' Returns only the middle 16 hex digits of the MD5 (words B and C).

    Public Shared Function md5_16(ByRef smessage As Object) As Object

        Dim a As Object
        Dim b As Object
        Dim c As Object
        Dim d As Object
        Dim aa As Object
        Dim bb As Object
        Dim cc As Object
        Dim dd As Object
        Dim x() As Object

        ' Initialise variables:
        m_lonbits(0) = 1
        m_lonbits(1) = 3
        m_lonbits(2) = 7
        m_lonbits(3) = 15
        m_lonbits(4) = 31
        m_lonbits(5) = 63
        m_lonbits(6) = 127
        m_lonbits(7) = 255
        m_lonbits(8) = 511
        m_lonbits(9) = 1023
        m_lonbits(10) = 2047
        m_lonbits(11) = 4095
        m_lonbits(12) = 8191
        m_lonbits(13) = 16383
        m_lonbits(14) = 32767
        m_lonbits(15) = 65535
        m_lonbits(16) = 131071
        m_lonbits(17) = 262143
        m_lonbits(18) = 524287
        m_lonbits(19) = 1048575
        m_lonbits(20) = 2097151
        m_lonbits(21) = 4194303
        m_lonbits(22) = 8388607
        m_lonbits(23) = 16777215
        m_lonbits(24) = 33554431
        m_lonbits(25) = 67108863
        m_lonbits(26) = 134217727
        m_lonbits(27) = 268435455
        m_lonbits(28) = 536870911
        m_lonbits(29) = 1073741823
        m_lonbits(30) = &H7FFFFFFF

        m_l2power(0) = 1
        m_l2power(1) = 2
        m_l2power(2) = 4
        m_l2power(3) = 8
        m_l2power(4) = 16
        m_l2power(5) = 32
        m_l2power(6) = 64
        m_l2power(7) = 128
        m_l2power(8) = 256
        m_l2power(9) = 512
        m_l2power(10) = 1024
        m_l2power(11) = 2048
        m_l2power(12) = 4096
        m_l2power(13) = 8192
        m_l2power(14) = 16384
        m_l2power(15) = 32768
        m_l2power(16) = 65536
        m_l2power(17) = 131072
        m_l2power(18) = 262144
        m_l2power(19) = 524288
        m_l2power(20) = 1048576
        m_l2power(21) = 2097152
        m_l2power(22) = 4194304
        m_l2power(23) = 8388608
        m_l2power(24) = 16777216
        m_l2power(25) = 33554432
        m_l2power(26) = 67108864
        m_l2power(27) = 134217728
        m_l2power(28) = 268435456
        m_l2power(29) = 536870912
        m_l2power(30) = 1073741824

        ' The padding, block loop and step sequence below match md5_PPC step for step, so both
        ' functions produce the same a, b, c and d for the same input.
        x = converttowordarray(smessage)

        ' Initialise variables:
        a = &H67452301
        b = &HEFCDAB89
        c = &H98BADCFE
        d = &H10325476
        Dim i As Object
        ' One pass per 64-byte block; aa through dd keep the block's starting state for the
        ' addition at the end of the pass.
        For i = 0 To UBound(x) Step 16

            aa = a
            bb = b
            cc = c
            dd = d

            md5_ff(a, b, c, d, x(i + 0), 7S, &HD76AA478)
            md5_ff(d, a, b, c, x(i + 1), 12S, &HE8C7B756)
            md5_ff(c, d, a, b, x(i + 2), 17S, &H242070DB)
            md5_ff(b, c, d, a, x(i + 3), 22S, &HC1BDCEEE)
            md5_ff(a, b, c, d, x(i + 4), 7S, &HF57C0FAF)
            md5_ff(d, a, b, c, x(i + 5), 12S, &H4787C62A)
            md5_ff(c, d, a, b, x(i + 6), 17S, &HA8304613)
            md5_ff(b, c, d, a, x(i + 7), 22S, &HFD469501)
            md5_ff(a, b, c, d, x(i + 8), 7S, &H698098D8)
            md5_ff(d, a, b, c, x(i + 9), 12S, &H8B44F7AF)
            md5_ff(c, d, a, b, x(i + 10), 17S, &HFFFF5BB1)
            md5_ff(b, c, d, a, x(i + 11), 22S, &H895CD7BE)
            md5_ff(a, b, c, d, x(i + 12), 7S, &H6B901122)
            md5_ff(d, a, b, c, x(i + 13), 12S, &HFD987193)
            md5_ff(c, d, a, b, x(i + 14), 17S, &HA679438E)
            md5_ff(b, c, d, a, x(i + 15), 22S, &H49B40821)
            md5_gg(a, b, c, d, x(i + 1), 5S, &HF61E2562)
            md5_gg(d, a, b, c, x(i + 6), 9S, &HC040B340)
            md5_gg(c, d, a, b, x(i + 11), 14S, &H265E5A51)
            md5_gg(b, c, d, a, x(i + 0), 20S, &HE9B6C7AA)
            md5_gg(a, b, c, d, x(i + 5), 5S, &HD62F105D)
            md5_gg(d, a, b, c, x(i + 10), 9S, &H2441453)
            md5_gg(c, d, a, b, x(i + 15), 14S, &HD8A1E681)
            md5_gg(b, c, d, a, x(i + 4), 20S, &HE7D3FBC8)
            md5_gg(a, b, c, d, x(i + 9), 5S, &H21E1CDE6)
            md5_gg(d, a, b, c, x(i + 14), 9S, &HC33707D6)
            md5_gg(c, d, a, b, x(i + 3), 14S, &HF4D50D87)
            md5_gg(b, c, d, a, x(i + 8), 20S, &H455A14ED)
            md5_gg(a, b, c, d, x(i + 13), 5S, &HA9E3E905)
            md5_gg(d, a, b, c, x(i + 2), 9S, &HFCEFA3F8)
            md5_gg(c, d, a, b, x(i + 7), 14S, &H676F02D9)
            md5_gg(b, c, d, a, x(i + 12), 20S, &H8D2A4C8A)
            md5_hh(a, b, c, d, x(i + 5), 4S, &HFFFA3942)
            md5_hh(d, a, b, c, x(i + 8), 11S, &H8771F681)
            md5_hh(c, d, a, b, x(i + 11), 16S, &H6D9D6122)
            md5_hh(b, c, d, a, x(i + 14), 23S, &HFDE5380C)
            md5_hh(a, b, c, d, x(i + 1), 4S, &HA4BEEA44)
            md5_hh(d, a, b, c, x(i + 4), 11S, &H4BDECFA9)
            md5_hh(c, d, a, b, x(i + 7), 16S, &HF6BB4B60)
            md5_hh(b, c, d, a, x(i + 10), 23S, &HBEBFBC70)
            md5_hh(a, b, c, d, x(i + 13), 4S, &H289B7EC6)
            md5_hh(d, a, b, c, x(i + 0), 11S, &HEAA127FA)
            md5_hh(c, d, a, b, x(i + 3), 16S, &HD4EF3085)
            md5_hh(b, c, d, a, x(i + 6), 23S, &H4881D05)
            md5_hh(a, b, c, d, x(i + 9), 4S, &HD9D4D039)
            md5_hh(d, a, b, c, x(i + 12), 11S, &HE6DB99E5)
            md5_hh(c, d, a, b, x(i + 15), 16S, &H1FA27CF8)
            md5_hh(b, c, d, a, x(i + 2), 23S, &HC4AC5665)
            md5_ii(a, b, c, d, x(i + 0), 6S, &HF4292244)
            md5_ii(d, a, b, c, x(i + 7), 10S, &H432AFF97)
            md5_ii(c, d, a, b, x(i + 14), 15S, &HAB9423A7)
            md5_ii(b, c, d, a, x(i + 5), 21S, &HFC93A039)
            md5_ii(a, b, c, d, x(i + 12), 6S, &H655B59C3)
            md5_ii(d, a, b, c, x(i + 3), 10S, &H8F0CCC92)
            md5_ii(c, d, a, b, x(i + 10), 15S, &HFFEFF47D)
            md5_ii(b, c, d, a, x(i + 1), 21S, &H85845DD1)
            md5_ii(a, b, c, d, x(i + 8), 6S, &H6FA87E4F)
            md5_ii(d, a, b, c, x(i + 15), 10S, &HFE2CE6E0)
            md5_ii(c, d, a, b, x(i + 6), 15S, &HA3014314)
            md5_ii(b, c, d, a, x(i + 13), 21S, &H4E0811A1)
            md5_ii(a, b, c, d, x(i + 4), 6S, &HF7537E82)
            md5_ii(d, a, b, c, x(i + 11), 10S, &HBD3AF235)
            md5_ii(c, d, a, b, x(i + 2), 15S, &H2AD7D2BB)
            md5_ii(b, c, d, a, x(i + 9), 21S, &HEB86D391)

            a = addunsigned(a, aa)
            b = addunsigned(b, bb)
            c = addunsigned(c, cc)
            d = addunsigned(d, dd)
        Next i

        ' Words b and c produce characters 9 through 24 of the 32-character digest that md5_PPC
        ' returns for the same input.
        md5_16 = UCase(wordtohex(b) & wordtohex(c))
    End Function ' md5_16

End Class
