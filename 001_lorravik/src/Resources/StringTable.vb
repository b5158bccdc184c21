Namespace Resources
''' <summary>
''' Holds a fixed set of text values as one byte array and hands each one out through its own shared
''' getter. Every getter names a cache slot and a byte slice, and decodes that slice only on its
''' first call. The array and the cache are both set up by the shared constructor, which runs before
''' any member of the class is first used.
''' </summary>
Friend Class StringTable
    ''' <summary>
    ''' After the shared constructor has run, this holds the decoded UTF-8 bytes of every text,
    ''' stored end to end. The getters give each text as a byte offset and a byte length into this
    ''' array, so any change to its contents must keep every slice in step.
    ''' </summary>
    Friend Shared EncodedBytes() As Byte
    ''' <summary>
    ''' This has one slot per getter, indexed by the number in the getter's name. A slot stays
    ''' Nothing until that getter first runs, and after that it holds the decoded string.
    ''' </summary>
    Friend Shared TextCache() As String

    ''' <summary>
    ''' Turns the UTF-8 bytes from offset to offset+length-1 into a string and stores it in the
    ''' cache slot. Offset and length count bytes, not characters, so a text that holds multi-byte
    ''' characters has a byte length larger than its character count. Any slice that runs past the
    ''' end of EncodedBytes makes GetString throw.
    ''' </summary>
    Private Shared Function DecodeText(ByVal index As Integer, ByVal offset As Integer, ByVal length As Integer) As String
        Dim text As String = System.Text.Encoding.UTF8.GetString(EncodedBytes, offset, length)
        ' Because the result is stored, later calls to the same getter return it from the cache
        ' and skip the decode.
        TextCache(index) = text
        Return text
    End Function
    ''' <summary>
    ''' Each getter follows one pattern. The two-argument If returns the cached string when it is
    ''' not Nothing, and evaluates DecodeText only when the slot is still empty. This slice is 1
    ''' byte long, starting at 0.
    ''' </summary>
    Public Shared Function GetText0() As String
        Dim index As Integer = 0
        Return If(TextCache(index), DecodeText(index, 0, 1))
    End Function
    ''' <summary>
    ''' This slice starts right after the previous one: 0 + 1 = 1. It is 7 bytes long, so the next
    ''' slice starts at 8.
    ''' </summary>
    Public Shared Function GetText1() As String
        Dim index As Integer = 1
        Return If(TextCache(index), DecodeText(index, 1, 7))
    End Function
    Public Shared Function GetText2() As String
        Dim index As Integer = 2
        Return If(TextCache(index), DecodeText(index, 8, 1))
    End Function
    ''' <summary>
    ''' With length 0, GetString returns an empty string. That value is cached and is not Nothing,
    ''' so later calls skip the decode. Because this slice takes no bytes, the next getter also
    ''' starts at 9.
    ''' </summary>
    Public Shared Function GetText3() As String
        Dim index As Integer = 3
        Return If(TextCache(index), DecodeText(index, 9, 0))
    End Function
    ''' <summary>
    ''' The slices continue end to end: 9 + 1 gives 10 for GetText5, and 10 + 10 gives 20 for
    ''' GetText6.
    ''' </summary>
    Public Shared Function GetText4() As String
        Dim index As Integer = 4
        Return If(TextCache(index), DecodeText(index, 9, 1))
    End Function
    Public Shared Function GetText5() As String
        Dim index As Integer = 5
        Return If(TextCache(index), DecodeText(index, 10, 10))
    End Function
    ''' <summary>
    ''' Elsewhere this value is the starting value for fields and is compared against to mean no
    ''' result.
    ''' </summary>
    Public Shared Function GetText6() As String
        Dim index As Integer = 6
        Return If(TextCache(index), DecodeText(index, 20, 3))
    End Function
    Public Shared Function GetText7() As String
        Dim index As Integer = 7
        Return If(TextCache(index), DecodeText(index, 23, 1))
    End Function
    Public Shared Function GetText8() As String
        Dim index As Integer = 8
        Return If(TextCache(index), DecodeText(index, 24, 3))
    End Function
    Public Shared Function GetText9() As String
        Dim index As Integer = 9
        Return If(TextCache(index), DecodeText(index, 27, 19))
    End Function
    Public Shared Function GetText10() As String
        Dim index As Integer = 10
        Return If(TextCache(index), DecodeText(index, 46, 43))
    End Function
    Public Shared Function GetText11() As String
        Dim index As Integer = 11
        Return If(TextCache(index), DecodeText(index, 89, 9))
    End Function
    Public Shared Function GetText12() As String
        Dim index As Integer = 12
        Return If(TextCache(index), DecodeText(index, 98, 10))
    End Function
    Public Shared Function GetText13() As String
        Dim index As Integer = 13
        Return If(TextCache(index), DecodeText(index, 108, 6))
    End Function
    Public Shared Function GetText14() As String
        Dim index As Integer = 14
        Return If(TextCache(index), DecodeText(index, 114, 45))
    End Function
    Public Shared Function GetText15() As String
        Dim index As Integer = 15
        Return If(TextCache(index), DecodeText(index, 159, 6))
    End Function
    Public Shared Function GetText16() As String
        Dim index As Integer = 16
        Return If(TextCache(index), DecodeText(index, 165, 7))
    End Function
    Public Shared Function GetText17() As String
        Dim index As Integer = 17
        Return If(TextCache(index), DecodeText(index, 172, 42))
    End Function
    Public Shared Function GetText18() As String
        Dim index As Integer = 18
        Return If(TextCache(index), DecodeText(index, 214, 52))
    End Function
    Public Shared Function GetText19() As String
        Dim index As Integer = 19
        Return If(TextCache(index), DecodeText(index, 266, 42))
    End Function
    Public Shared Function GetText20() As String
        Dim index As Integer = 20
        Return If(TextCache(index), DecodeText(index, 308, 4))
    End Function
    Public Shared Function GetText21() As String
        Dim index As Integer = 21
        Return If(TextCache(index), DecodeText(index, 312, 7))
    End Function
    Public Shared Function GetText22() As String
        Dim index As Integer = 22
        Return If(TextCache(index), DecodeText(index, 319, 45))
    End Function
    Public Shared Function GetText23() As String
        Dim index As Integer = 23
        ' This is the longest slice so far. It covers bytes 364 to 427, and 364 + 64 = 428 starts
        ' GetText24.
        Return If(TextCache(index), DecodeText(index, 364, 64))
    End Function
    Public Shared Function GetText24() As String
        Dim index As Integer = 24
        Return If(TextCache(index), DecodeText(index, 428, 11))
    End Function
    Public Shared Function GetText25() As String
        Dim index As Integer = 25
        Return If(TextCache(index), DecodeText(index, 439, 32))
    End Function
    Public Shared Function GetText26() As String
        Dim index As Integer = 26
        ' This slice covers bytes 471 to 566, and 471 + 96 = 567 starts GetText27.
        Return If(TextCache(index), DecodeText(index, 471, 96))
    End Function
    Public Shared Function GetText27() As String
        Dim index As Integer = 27
        Return If(TextCache(index), DecodeText(index, 567, 85))
    End Function
    Public Shared Function GetText28() As String
        Dim index As Integer = 28
        Return If(TextCache(index), DecodeText(index, 652, 45))
    End Function
    Public Shared Function GetText29() As String
        Dim index As Integer = 29
        Return If(TextCache(index), DecodeText(index, 697, 43))
    End Function
    Public Shared Function GetText30() As String
        Dim index As Integer = 30
        Return If(TextCache(index), DecodeText(index, 740, 9))
    End Function
    Public Shared Function GetText31() As String
        Dim index As Integer = 31
        Return If(TextCache(index), DecodeText(index, 749, 35))
    End Function
    Public Shared Function GetText32() As String
        Dim index As Integer = 32
        Return If(TextCache(index), DecodeText(index, 784, 23))
    End Function
    Public Shared Function GetText33() As String
        Dim index As Integer = 33
        Return If(TextCache(index), DecodeText(index, 807, 33))
    End Function
    Public Shared Function GetText34() As String
        Dim index As Integer = 34
        Return If(TextCache(index), DecodeText(index, 840, 9))
    End Function
    Public Shared Function GetText35() As String
        Dim index As Integer = 35
        Return If(TextCache(index), DecodeText(index, 849, 10))
    End Function
    Public Shared Function GetText36() As String
        Dim index As Integer = 36
        Return If(TextCache(index), DecodeText(index, 859, 15))
    End Function
    Public Shared Function GetText37() As String
        Dim index As Integer = 37
        Return If(TextCache(index), DecodeText(index, 874, 11))
    End Function
    Public Shared Function GetText38() As String
        Dim index As Integer = 38
        Return If(TextCache(index), DecodeText(index, 885, 6))
    End Function
    Public Shared Function GetText39() As String
        Dim index As Integer = 39
        Return If(TextCache(index), DecodeText(index, 891, 20))
    End Function
    Public Shared Function GetText40() As String
        Dim index As Integer = 40
        Return If(TextCache(index), DecodeText(index, 911, 39))
    End Function
    Public Shared Function GetText41() As String
        Dim index As Integer = 41
        Return If(TextCache(index), DecodeText(index, 950, 8))
    End Function
    Public Shared Function GetText42() As String
        Dim index As Integer = 42
        Return If(TextCache(index), DecodeText(index, 958, 49))
    End Function
    Public Shared Function GetText43() As String
        Dim index As Integer = 43
        ' Offsets go past 1000 from here on. They remain plain byte indexes into the one decoded
        ' array.
        Return If(TextCache(index), DecodeText(index, 1007, 3))
    End Function
    Public Shared Function GetText44() As String
        Dim index As Integer = 44
        Return If(TextCache(index), DecodeText(index, 1010, 20))
    End Function
    Public Shared Function GetText45() As String
        Dim index As Integer = 45
        ' This 1-byte slice is read with Convert.ToChar elsewhere, which needs the decoded string
        ' to be exactly one character. That holds only if this byte decodes to a single-byte UTF-8
        ' character.
        Return If(TextCache(index), DecodeText(index, 1030, 1))
    End Function
    Public Shared Function GetText46() As String
        Dim index As Integer = 46
        Return If(TextCache(index), DecodeText(index, 1031, 1))
    End Function
    Public Shared Function GetText47() As String
        Dim index As Integer = 47
        Return If(TextCache(index), DecodeText(index, 1032, 4))
    End Function
    Public Shared Function GetText48() As String
        Dim index As Integer = 48
        Return If(TextCache(index), DecodeText(index, 1036, 18))
    End Function
    Public Shared Function GetText49() As String
        Dim index As Integer = 49
        Return If(TextCache(index), DecodeText(index, 1054, 3))
    End Function
    Public Shared Function GetText50() As String
        Dim index As Integer = 50
        Return If(TextCache(index), DecodeText(index, 1057, 4))
    End Function
    Public Shared Function GetText51() As String
        Dim index As Integer = 51
        Return If(TextCache(index), DecodeText(index, 1061, 5))
    End Function
    Public Shared Function GetText52() As String
        Dim index As Integer = 52
        Return If(TextCache(index), DecodeText(index, 1066, 5))
    End Function
    Public Shared Function GetText53() As String
        Dim index As Integer = 53
        Return If(TextCache(index), DecodeText(index, 1071, 1))
    End Function
    Public Shared Function GetText54() As String
        Dim index As Integer = 54
        Return If(TextCache(index), DecodeText(index, 1072, 49))
    End Function
    Public Shared Function GetText55() As String
        Dim index As Integer = 55
        ' This is the last slice. It ends at 1121 + 10 = 1131, so decoding it needs EncodedBytes
        ' to hold at least 1131 bytes.
        Return If(TextCache(index), DecodeText(index, 1121, 10))
    End Function

    ''' <summary>
    ''' The shared constructor runs once, before the first getter call. So every getter sees the
    ''' array already in its decoded form and never decodes the raw values again.
    ''' </summary>
    Shared Sub New()
        ' ReDim with upper bound 55 gives 56 slots, numbered 0 to 55, one for each of GetText0 to
        ' GetText55. A new getter needs this bound raised, or it fails with
        ' IndexOutOfRangeException.
        ReDim TextCache(55)
        EncodedBytes = {135, 248, 221, 202, 205, 202, 223, 222, 222, 131, 144, 145, 150, 151, 137, 149, 138, 150, 136, 137, 240, 144, 253, 151, 235, 214, 195, 242, 218, 216, 193, 209, 205, 234, 252, 236, 174, 195, 229, 238, 231, 237, 243, 232, 232, 224, 236, 241, 238, 235, 235, 163, 177, 176, 255, 232, 255, 230, 252, 228, 229, 240, 245, 225, 143, 197, 139, 134, 131, 192, 156, 133, 146, 204, 144, 130, 147, 148, 150, 134, 146, 158, 155, 146, 208, 143, 148, 141, 205, 134, 131, 148, 132, 153, 149, 152, 175, 246, 238, 185, 175, 188, 191, 186, 173, 177, 164, 252, 133, 181, 161, 164, 174, 190, 176, 173, 170, 175, 175, 231, 253, 252, 179, 164, 187, 162, 184, 160, 89, 76, 73, 93, 75, 1, 79, 66, 79, 12, 80, 73, 86, 8, 84, 70, 93, 94, 76, 76, 77, 90, 78, 81, 91, 80, 30, 65, 94, 71, 11, 77, 105, 100, 108, 108, 51, 41, 116, 120, 113, 102, 114, 60, 110, 115, 112, 117, 105, 33, 55, 54, 125, 106, 113, 104, 126, 102, 99, 118, 119, 99, 113, 59, 9, 4, 5, 70, 30, 7, 28, 66, 18, 0, 18, 4, 7, 3, 5, 21, 10, 85, 8, 17, 14, 64, 20, 9, 6, 3, 3, 75, 89, 88, 23, 0, 39, 62, 36, 60, 61, 40, 45, 57, 39, 109, 35, 46, 43, 104, 52, 45, 42, 116, 40, 58, 44, 58, 61, 57, 55, 61, 36, 52, 36, 39, 38, 60, 217, 206, 196, 192, 205, 129, 220, 197, 210, 156, 200, 213, 210, 215, 215, 159, 149, 148, 219, 204, 211, 202, 208, 200, 193, 212, 209, 197, 211, 153, 215, 218, 231, 164, 248, 225, 254, 160, 252, 238, 241, 230, 244, 239, 233, 227, 225, 171, 234, 243, 232, 166, 230, 246, 248, 160, 180, 235, 254, 254, 242, 242, 169, 253, 158, 159, 152, 154, 212, 192, 195, 142, 151, 142, 149, 141, 147, 148, 131, 132, 142, 158, 214, 154, 145, 146, 211, 141, 154, 131, 223, 129, 149, 132, 145, 129, 175, 165, 188, 167, 161, 171, 169, 227, 178, 171, 176, 254, 146, 175, 173, 182, 250, 171, 170, 182, 186, 170, 191, 169, 242, 183, 191, 180, 165, 247, 186, 186, 94, 11, 71, 79, 72, 74, 94, 13, 67, 3, 84, 83, 79, 70, 72, 5, 78, 83, 74, 86, 75, 88, 84, 29, 70, 91, 89, 66, 22, 91, 93, 86, 111, 101, 123, 108, 46, 124, 105, 127, 116, 106, 99, 100, 69, 114, 105, 112, 118, 110, 107, 94, 127, 107, 121, 73, 122, 122, 99, 49, 102, 101, 123, 113, 31, 8, 28, 73, 7, 28, 76, 12, 14, 17, 5, 0, 2, 30, 68, 12, 20, 91, 12, 11, 23, 30, 16, 60, 82, 5, 17, 29, 31, 19, 84, 25, 35, 40, 45, 39, 61, 42, 108, 44, 46, 49, 37, 32, 34, 62, 100, 32, 34, 50, 43, 45, 126, 112, 124, 56, 42, 58, 35, 37, 51, 51, 116, 51, 197, 217, 136, 221, 198, 198, 223, 141, 195, 192, 195, 206, 211, 201, 208, 133, 219, 213, 220, 153, 223, 159, 200, 207, 219, 210, 220, 145, 218, 222, 215, 208, 228, 248, 237, 169, 237, 238, 226, 227, 237, 247, 160, 227, 227, 167, 229, 230, 238, 242, 238, 248, 234, 250, 248, 220, 178, 231, 226, 248, 247, 251, 180, 249, 131, 136, 141, 135, 157, 138, 204, 139, 141, 145, 192, 149, 142, 142, 151, 197, 155, 139, 136, 149, 151, 156, 157, 137, 155, 156, 158, 209, 151, 153, 144, 213, 191, 184, 173, 187, 238, 184, 173, 190, 226, 162, 172, 179, 163, 166, 160, 188, 250, 178, 171, 170, 171, 186, 184, 241, 242, 178, 190, 181, 246, 191, 181, 166, 10, 69, 71, 94, 14, 74, 84, 93, 75, 81, 69, 69, 127, 72, 81, 87, 26, 79, 74, 80, 95, 83, 28, 85, 83, 64, 16, 83, 83, 82, 90, 21, 107, 104, 124, 96, 120, 110, 120, 104, 102, 35, 111, 111, 38, 115, 108, 108, 105, 59, 117, 120, 125, 119, 117, 115, 119, 123, 100, 101, 102, 100, 46, 58, 69, 8, 29, 4, 27, 3, 25, 30, 5, 2, 20, 4, 72, 4, 11, 8, 85, 11, 16, 9, 81, 15, 31, 28, 22, 23, 4, 3, 31, 22, 24, 91, 58, 35, 56, 118, 54, 46, 60, 61, 33, 44, 36, 36, 123, 97, 60, 32, 34, 43, 49, 43, 59, 44, 97, 109, 98, 99, 96, 124, 102, 103, 121, 101, 154, 141, 208, 221, 220, 198, 205, 193, 199, 219, 208, 200, 212, 194, 215, 152, 156, 195, 214, 214, 202, 218, 207, 128, 243, 195, 192, 151, 206, 195, 198, 220, 235, 231, 230, 230, 234, 234, 177, 218, 235, 237, 179, 179, 217, 201, 225, 241, 237, 244, 234, 242, 223, 251, 253, 237, 230, 246, 226, 210, 249, 249, 242, 252, 141, 158, 154, 136, 154, 134, 131, 131, 171, 179, 165, 143, 135, 133, 136, 128, 158, 182, 153, 154, 191, 155, 152, 143, 151, 128, 131, 166, 159, 153, 199, 199, 149, 155, 186, 166, 173, 170, 191, 190, 173, 177, 144, 179, 169, 164, 161, 182, 169, 180, 170, 144, 186, 153, 189, 180, 190, 182, 180, 146, 185, 185, 160, 180, 73, 95, 65, 71, 73, 15, 95, 72, 80, 85, 69, 83, 8, 9, 10, 40, 48, 122, 86, 25, 81, 81, 80, 84, 92, 86, 16, 71, 83, 69, 71, 92, 101, 101, 40, 106, 97, 122, 96, 105, 34, 109, 111, 117, 38, 101, 97, 37, 124, 116, 109, 119, 122, 49, 90, 124, 123, 127, 117, 117, 27, 29, 124, 97, 30, 27, 27, 83, 65, 64, 15, 24, 15, 22, 12, 20, 21, 0, 5, 17, 31, 85, 27, 22, 19, 80, 12, 21, 2, 92, 10, 29, 3, 40, 4, 22, 45, 46, 60, 40, 62, 63, 37, 35, 36, 44, 110, 49, 46, 55, 123, 111, 116, 113, 28, 54, 41, 49, 48, 50, 51, 55, 57, 63, 49, 119, 4, 52, 201, 192, 201, 206, 203, 143, 131, 241, 136, 141, 195, 212, 229, 200, 201, 199, 211, 213, 209, 215, 217, 159, 236, 220, 209, 216, 209, 214, 211, 151, 154, 214, 255, 165, 252, 228, 254, 203, 227, 227, 231, 162, 170, 175, 242, 234, 244, 171, 242, 239, 236, 233, 237, 165, 179, 178, 241, 230, 253, 228, 250, 226, 231, 242, 139, 159, 141, 199, 141, 128, 129, 194, 146, 139, 144, 206, 156, 139, 145, 186, 138, 152, 159, 156, 138, 158, 140, 141, 150, 146, 132, 144, 216, 135, 156, 133, 245, 237, 176, 191, 171, 189, 191, 164, 173, 173, 253}
        ' Decodes in place. Each byte is XORed with its own position and with 170. Because
        ' position is part of the key, moving or inserting a byte changes how every later byte
        ' decodes.
        For i As Integer = 0 To EncodedBytes.Length - 1
            ' Positions run past 255, and a byte XORed with such a position gives a value above
            ' the byte range. For example, at position 300 the 256 bit of 300 survives the XOR,
            ' and And 255 clears it, so CByte does not overflow.
            EncodedBytes(i) = CByte((EncodedBytes(i) Xor i Xor 170) And 255)
        Next i

    End Sub
End Class
End Namespace
