' Holds a set of texts packed into one shared byte array and hands each out through its own
' accessor, decoding it only when first requested. The shared constructor first transforms every
' byte of the array in place, position by position, so the accessors can later read plain UTF-8
' from it. Each accessor names a fixed slot, start offset and byte count, and the slices follow
' one another back to back: each offset is the previous offset plus the previous count. Decoded
' texts are kept in a parallel cache, so later calls return the stored string without touching the
' bytes again.
Imports System.Runtime.InteropServices

Namespace EncodedStrings
    <StructLayout(LayoutKind.Auto, CharSet:=CharSet.Auto)>
    Friend Class StringTable
        ''' <summary>
        ''' After the shared constructor has run, this holds the transformed bytes; the accessors'
        ''' offsets are positions in this whole array, not in any per-text buffer.
        ''' </summary>
        Friend Shared _encodedBytes As Byte()
        ''' <summary>
        ''' One slot per accessor, indexed by the accessor's number; a slot stays Nothing until its
        ''' text has been decoded once.
        ''' </summary>
        Friend Shared _cachedStrings As String()

        ''' <summary>
        ''' Reads count bytes from offset as UTF-8, stores the text in slot index and returns it.
        ''' Offset and count alone decide which bytes are read, and nothing checks them against the
        ''' slot number. A range running past the array end makes GetString throw, and then nothing
        ''' is cached.
        ''' </summary>
        Private Shared Function DecodeAt(index As Integer, offset As Integer, count As Integer) As String
            Dim text As String = System.Text.Encoding.UTF8.GetString(_encodedBytes, offset, count)
            _cachedStrings(index) = text
            Return text
        End Function

        Public Shared Function GetText0() As String
            ' If() returns the slot when it is not Nothing and calls DecodeAt only otherwise, so
            ' decoding happens on the first call and is skipped once the slot is filled. This
            ' slice covers bytes 0 to 27, so the next one begins at 28.
            Return If(_cachedStrings(0), DecodeAt(0, 0, 28))
        End Function

        Public Shared Function GetText1() As String
            ' Starts at 28 = 0 + 28, exactly where the first slice ends.
            Return If(_cachedStrings(1), DecodeAt(1, 28, 5))
        End Function

        Public Shared Function GetText2() As String
            Return If(_cachedStrings(2), DecodeAt(2, 33, 2))
        End Function

        Public Shared Function GetText3() As String
            Return If(_cachedStrings(3), DecodeAt(3, 35, 9))
        End Function

        Public Shared Function GetText4() As String
            Return If(_cachedStrings(4), DecodeAt(4, 44, 6))
        End Function

        Public Shared Function GetText5() As String
            Return If(_cachedStrings(5), DecodeAt(5, 50, 17))
        End Function

        Public Shared Function GetText6() As String
            Return If(_cachedStrings(6), DecodeAt(6, 67, 24))
        End Function

        Public Shared Function GetText7() As String
            Return If(_cachedStrings(7), DecodeAt(7, 91, 12))
        End Function

        Public Shared Function GetText8() As String
            ' Starts at 103 = 91 + 12, the end of the slice before it, and spans 34 bytes up to
            ' 136.
            Return If(_cachedStrings(8), DecodeAt(8, 103, 34))
        End Function

        Public Shared Function GetText9() As String
            Return If(_cachedStrings(9), DecodeAt(9, 137, 13))
        End Function

        Public Shared Function GetText10() As String
            Return If(_cachedStrings(10), DecodeAt(10, 150, 25))
        End Function

        Public Shared Function GetText11() As String
            Return If(_cachedStrings(11), DecodeAt(11, 175, 9))
        End Function

        Public Shared Function GetText12() As String
            Return If(_cachedStrings(12), DecodeAt(12, 184, 53))
        End Function

        Public Shared Function GetText13() As String
            Return If(_cachedStrings(13), DecodeAt(13, 237, 6))
        End Function

        Public Shared Function GetText14() As String
            Return If(_cachedStrings(14), DecodeAt(14, 243, 43))
        End Function

        Public Shared Function GetText15() As String
            Return If(_cachedStrings(15), DecodeAt(15, 286, 9))
        End Function

        Public Shared Function GetText16() As String
            Return If(_cachedStrings(16), DecodeAt(16, 295, 10))
        End Function

        Public Shared Function GetText17() As String
            Return If(_cachedStrings(17), DecodeAt(17, 305, 11))
        End Function

        Public Shared Function GetText18() As String
            Return If(_cachedStrings(18), DecodeAt(18, 316, 23))
        End Function

        Public Shared Function GetText19() As String
            Return If(_cachedStrings(19), DecodeAt(19, 339, 5))
        End Function

        Public Shared Function GetText20() As String
            Return If(_cachedStrings(20), DecodeAt(20, 344, 21))
        End Function

        Public Shared Function GetText21() As String
            Return If(_cachedStrings(21), DecodeAt(21, 365, 62))
        End Function

        Public Shared Function GetText22() As String
            Return If(_cachedStrings(22), DecodeAt(22, 427, 7))
        End Function

        Public Shared Function GetText23() As String
            Return If(_cachedStrings(23), DecodeAt(23, 434, 3))
        End Function

        Public Shared Function GetText24() As String
            Return If(_cachedStrings(24), DecodeAt(24, 437, 60))
        End Function

        Public Shared Function GetText25() As String
            Return If(_cachedStrings(25), DecodeAt(25, 497, 19))
        End Function

        Public Shared Function GetText26() As String
            Return If(_cachedStrings(26), DecodeAt(26, 516, 30))
        End Function

        Public Shared Function GetText27() As String
            Return If(_cachedStrings(27), DecodeAt(27, 546, 28))
        End Function

        Public Shared Function GetText28() As String
            Return If(_cachedStrings(28), DecodeAt(28, 574, 31))
        End Function

        Public Shared Function GetText29() As String
            Return If(_cachedStrings(29), DecodeAt(29, 605, 7))
        End Function

        Public Shared Function GetText30() As String
            ' The longest slice, 128 bytes from 612, ending just before 740, where the next slice
            ' starts.
            Return If(_cachedStrings(30), DecodeAt(30, 612, 128))
        End Function

        Public Shared Function GetText31() As String
            Return If(_cachedStrings(31), DecodeAt(31, 740, 14))
        End Function

        Public Shared Function GetText32() As String
            ' A zero-byte range at 754, so the next accessor also starts at 754 (754 + 0).
            Return If(_cachedStrings(32), DecodeAt(32, 754, 0))
        End Function

        Public Shared Function GetText33() As String
            Return If(_cachedStrings(33), DecodeAt(33, 754, 28))
        End Function

        Public Shared Function GetText34() As String
            Return If(_cachedStrings(34), DecodeAt(34, 782, 27))
        End Function

        Public Shared Function GetText35() As String
            Return If(_cachedStrings(35), DecodeAt(35, 809, 29))
        End Function

        Public Shared Function GetText36() As String
            Return If(_cachedStrings(36), DecodeAt(36, 838, 25))
        End Function

        Public Shared Function GetText37() As String
            ' The last slice, 2 bytes from 863, ends before 865 = 863 + 2.
            Return If(_cachedStrings(37), DecodeAt(37, 863, 2))
        End Function

        ''' <summary>
        ''' The shared constructor runs once, before the first access to any shared member. Every
        ''' accessor, and every direct read of the Friend fields, therefore sees the transformed
        ''' bytes and an allocated cache.
        ''' </summary>
        Shared Sub New()
            ' An upper bound of 37 gives 38 slots, numbered 0 to 37, one for each accessor
            ' GetText0 through GetText37.
            _cachedStrings = New String(37) {}
            _encodedBytes = New Byte() {254, 195, 205, 137, 207, 223, 220, 193, 203, 192, 193, 213, 207, 200, 202, 133, 211, 200, 152, 208, 218, 211, 217, 147, 156, 157, 189, 187, 213, 218, 208, 250, 193, 196, 195, 234, 227, 235, 207, 236, 236, 224, 229, 237, 197, 230, 234, 230, 255, 247, 247, 233, 221, 240, 236, 228, 198, 252, 211, 253, 255, 231, 246, 250, 139, 153, 140, 170, 129, 159, 149, 205, 176, 134, 147, 148, 138, 147, 196, 177, 149, 219, 187, 149, 151, 143, 158, 146, 147, 129, 148, 163, 151, 147, 157, 154, 136, 190, 188, 189, 161, 161, 254, 142, 173, 179, 185, 225, 148, 162, 183, 176, 182, 175, 248, 142, 183, 171, 180, 180, 188, 243, 147, 164, 164, 165, 177, 187, 94, 11, 108, 91, 79, 88, 69, 67, 69, 64, 72, 98, 84, 66, 69, 81, 95, 121, 84, 86, 93, 84, 127, 79, 87, 82, 68, 84, 22, 118, 90, 21, 75, 101, 103, 103, 119, 98, 99, 120, 113, 35, 66, 109, 105, 100, 111, 102, 114, 73, 125, 120, 125, 107, 115, 111, 87, 125, 113, 115, 122, 114, 52, 71, 15, 10, 11, 29, 1, 29, 76, 31, 23, 13, 19, 65, 53, 15, 11, 18, 55, 20, 28, 28, 18, 44, 12, 28, 17, 22, 38, 24, 19, 0, 7, 85, 43, 45, 60, 44, 60, 111, 30, 40, 37, 38, 46, 76, 76, 11, 37, 39, 63, 55, 105, 24, 58, 59, 53, 41, 59, 60, 62, 48, 58, 119, 27, 37, 222, 194, 199, 199, 142, 233, 195, 223, 130, 226, 213, 213, 201, 228, 229, 225, 154, 250, 202, 218, 214, 214, 200, 216, 209, 199, 197, 195, 211, 141, 243, 199, 229, 254, 248, 203, 225, 247, 189, 217, 240, 234, 237, 214, 239, 233, 224, 234, 237, 253, 234, 244, 205, 250, 232, 233, 251, 253, 247, 226, 220, 195, 214, 181, 190, 153, 129, 132, 185, 134, 130, 137, 141, 148, 192, 178, 131, 147, 144, 140, 148, 156, 139, 171, 187, 184, 185, 179, 173, 128, 152, 158, 129, 154, 155, 145, 175, 167, 187, 185, 175, 172, 169, 187, 171, 166, 183, 178, 203, 202, 206, 200, 208, 246, 245, 244, 243, 242, 241, 240, 255, 254, 253, 252, 251, 250, 249, 248, 7, 6, 5, 4, 3, 2, 1, 0, 15, 14, 13, 12, 11, 10, 9, 8, 23, 22, 21, 20, 19, 18, 17, 16, 31, 30, 29, 28, 27, 26, 25, 24, 39, 38, 37, 36, 35, 34, 33, 32, 47, 14, 10, 33, 122, 39, 82, 96, 104, 59, 56, 101, 62, 18, 22, 48, 63, 62, 61, 60, 59, 58, 57, 56, 71, 70, 69, 68, 67, 66, 65, 64, 79, 78, 77, 76, 75, 74, 73, 72, 87, 86, 85, 84, 83, 82, 81, 80, 95, 94, 93, 92, 91, 90, 89, 88, 103, 102, 101, 100, 99, 98, 97, 96, 111, 110, 109, 108, 107, 106, 105, 72, 80, 105, 108, 104, 111, 31, 12, 53, 51, 62, 6, 36, 30, 56, 58, 50, 230, 194, 198, 193, 236, 158, 237, 154, 146, 147, 146, 150, 148, 230, 230, 150, 248, 253, 128, 143, 250, 141, 249, 132, 133, 130, 243, 131, 243, 143, 135, 134, 164, 184, 194, 221, 204, 162, 207, 185, 199, 176, 180, 176, 192, 183, 189, 193, 220, 222, 160, 174, 171, 219, 168, 169, 215, 209, 169, 167, 212, 211, 165, 166, 171, 222, 191, 218, 219, 219, 191, 171, 218, 212, 212, 182, 163, 181, 215, 208, 206, 186, 203, 205, 207, 184, 207, 185, 192, 199, 193, 182, 197, 182, 183, 180, 142, 157, 141, 155, 154, 167, 169, 237, 171, 173, 179, 181, 167, 171, 168, 160, 190, 251, 174, 188, 172, 172, 181, 178, 188, 243, 191, 183, 246, 157, 128, 151, 10, 127, 90, 64, 67, 120, 69, 67, 70, 76, 87, 1, 85, 82, 84, 85, 85, 73, 76, 74, 30, 74, 76, 29, 70, 92, 16, 115, 68, 94, 87, 70, 73, 74, 76, 41, 88, 61, 57, 45, 109, 109, 108, 120, 40, 10, 14, 78, 115, 117, 124, 117, 103, 63, 127, 114, 124, 103, 113, 114, 98, 55, 125, 123, 12, 4, 40, 3, 26, 13, 27, 2, 16, 15, 4, 79, 5, 8, 9, 69, 28, 20, 10, 89, 19, 16, 14, 24, 82, 18, 3, 2, 31, 4, 0, 20, 36, 40, 45, 103, 4, 27, 14, 109, 22, 49, 41, 44, 17, 46, 42, 33, 53, 44, 11, 60, 50, 58, 63, 41, 114, 53, 57, 35, 37, 35, 116, 34, 195, 197, 204, 198, 217, 143, 207, 194, 208, 205, 197, 211, 156, 135, 247, 192, 214, 222, 219, 205, 158, 204, 217, 222, 221, 221, 212, 145, 193, 222, 218, 209, 229, 252, 168, 234, 225, 253, 226, 232, 240, 142, 138, 207, 233, 243, 236, 236, 244, 252, 184, 248, 232, 254, 245, 241, 243, 241, 252, 244, 182, 227, 251, 181, 158, 153, 129, 132, 192, 207, 185, 131, 135, 155, 144, 132, 133, 147, 129, 129, 218, 158, 138, 139, 145, 141, 220, 146, 145, 144, 133, 131, 133, 205, 212, 248, 192}
            ' Each byte is replaced by itself Xor its own index Xor 170, so its result depends on
            ' where it sits. The whole array must be transformed before any slice is decoded, and
            ' inserting, removing or moving bytes would change what every later byte turns into.
            For i As Integer = 0 To _encodedBytes.Length - 1
                ' i is an Integer, so from index 256 on the Xor can set bits above the low eight.
                ' For example, 300 is &H12C, and its &H100 bit survives the Xor with any byte
                ' value, giving at least 256. And &HFF keeps only the low eight bits, so CByte
                ' gets a value from 0 to 255 instead of throwing an OverflowException.
                _encodedBytes(i) = CByte((_encodedBytes(i) Xor i Xor 170) And &HFF)
            Next
        End Sub
    End Class
End Namespace
