Namespace Passwordstate

    Public Class Crypto

        ' Each character of Text XORed with the key's characters in turn, as four hexadecimal digits
        Public Shared Function XOREncryption(Key As String, Text As String) As String
            Dim Result As String = ""
            For i As Integer = 0 To Len(Text) - 1
                ' Two UTF-16 code units XOR to at most FFFF, so X4 always gives four digits; for
                ' example, "1" under key "9119" is 31 Xor 39, which gives "0008".
                Result &= (AscW(Text(i)) Xor AscW(Key(i Mod Key.Length))).ToString("X4")
            Next
            Return Result
        End Function

        Public Shared Function XORDecryption(Key As String, Text As String) As String
            Dim Result As String = ""
            For i As Integer = 0 To Len(Text) \ 4 - 1
                ' Each four-digit group is parsed as hexadecimal and XORed with the key character
                ' at the group's index, and any trailing partial group is dropped.
                Result &= ChrW(Convert.ToInt32(Text.Substring(i * 4, 4), 16) Xor AscW(Key(i Mod Key.Length)))
            Next
            Return Result
        End Function

    End Class

End Namespace
