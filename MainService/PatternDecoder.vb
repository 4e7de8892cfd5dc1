''' <summary>
''' Decodes a letter-only key string into a short text and a header of dates and small numbers. It
''' returns 0 on success or a negative code from the first check that fails. Decode picks one letter
''' from each four-letter group and keeps the first 26 picked letters as a private alphabet in
''' keyAlphabet. It turns the remaining letters into 16-bit blocks through AlphabetIndex and lays
''' their bits into a 16-row grid. The grid's last three columns form the header; the others carry
''' text plus a parity column. Results go to the public fields, which may be partly filled when a
''' later check fails.
''' </summary>
Module PatternDecoder

    Public InputText As String
    Public NibbleValue As Long
    Public SevenBitValue As Long
    Public DecodedText As String
    Public StartDate As Date
    Public EndDate As Date
    Private keyAlphabet(25) As String

    ''' <summary>
    ''' Return codes: -5 if the input length is not a multiple of four, -4 for a bad picked-letter
    ''' count or a repeated alphabet letter, -3 for a picked character outside A–Z, -1 for a parity
    ''' mismatch, and -2 for a header checksum mismatch.
    ''' </summary>
    Public Function Decode() As Long
        Dim part As String
        Dim headerBits() As Boolean, headerMatrix(,) As Boolean, result As Long, blockCount As Long, durationDays As Long
        Dim shuffled As String
        Dim used() As Boolean
        Dim dataMatrix(,) As Boolean
        Dim blockValues() As Long
        Dim bits() As Boolean, matrix(,) As Boolean, checksum As Long, startDays As Long, i As Long, j As Long, k As Long, parity As Boolean
        Dim letterTable() As String
        Dim letter As String
        Dim letters(25) As String

        letters(0) = "A" : letters(1) = "B"
        letters(2) = "C"
        letters(3) = "D" : letters(4) = "E"
        letters(5) = "F"
        letters(6) = "G" : letters(7) = "H" : letters(8) = "I"
        letters(9) = "J"
        letters(10) = "K"
        letters(11) = "L"
        letters(12) = "M"
        letters(13) = "N" : letters(14) = "O"
        letters(15) = "P" : letters(16) = "Q"
        letters(17) = "R"
        letters(18) = "S"
        letters(19) = "T"
        letters(20) = "U"
        letters(21) = "V" : letters(22) = "W"
        letters(23) = "X" : letters(24) = "Y"
        letters(25) = "Z"
        letterTable = letters
        shuffled = ""

        If Len(InputText) Mod 4 <> 0 Then Return -5
        k = 1
        ' Group j contributes only its character at position (j Mod 4) + 1, so groups 1 to 5 give
        ' their 2nd, 3rd, 4th, 1st and 2nd characters.
        For j = 1 To Len(InputText) \ 4
            part = Mid(InputText, k, 4)
            k = k + 4
            For i = 0 To 3
                If i = j Mod 4 Then
                    letter = Mid(part, i + 1, 1)
                    shuffled &= letter
                End If
            Next
        Next
        DecodedText = ""

        ReDim used(25)
        ' After the 26-letter alphabet, the rest must split into whole four-letter blocks; for
        ' example, 46 picked letters give 5 blocks.
        If (Len(shuffled) - 26) Mod 4 <> 0 Then Return -4
        For i = 0 To 25
            used(i) = False
        Next

        For i = 1 To Len(shuffled)
            If Asc(Mid(shuffled, i, 1)) > 90 Or Asc(Mid(shuffled, i, 1)) < 65 Then Return -3
        Next

        ' The first 26 picked letters must be a permutation of A–Z, and used catches any repeat.
        part = Left(shuffled, 26)
        For i = 1 To 26
            j = Asc(Mid(part, i, 1)) - 65
            If used(j) Then Return -4
            used(j) = True
        Next

        For i = 0 To 25
            keyAlphabet(i) = Mid(part, i + 1, 1)
        Next
        part = Mid(shuffled, 27)

        blockCount = CLng(Len(part) / 4)
        ReDim blockValues(blockCount - 1)
        For i = 0 To blockCount - 1
            ' Each block is a base-26 number over positions in the private alphabet; positions 0,
            ' 0, 1, 2 give 26 + 2 = 28. The Mod keeps the low 16 bits.
            blockValues(i) = AlphabetIndex(Mid(part, (i * 4) + 1, 1)) * 17576 + AlphabetIndex(Mid(part, (i * 4) + 2, 1)) * 676 + AlphabetIndex(Mid(part, (i * 4) + 3, 1)) * 26 + AlphabetIndex(Mid(part, (i * 4) + 4, 1))
            blockValues(i) = blockValues(i) Mod 65536
        Next

        ' Bits are stored 16 per block, most significant first. Each integer division moves the
        ' wanted bit to the low end for IsOdd.
        ReDim bits(blockCount * 16 - 1)
        For i = 0 To blockCount - 1
            bits(i * 16) = IsOdd(blockValues(i) \ 32768)
            bits(i * 16 + 1) = IsOdd(blockValues(i) \ 16384)
            bits(i * 16 + 2) = IsOdd(blockValues(i) \ 8192)
            bits(i * 16 + 3) = IsOdd(blockValues(i) \ 4096)
            bits(i * 16 + 4) = IsOdd(blockValues(i) \ 2048)
            bits(i * 16 + 5) = IsOdd(blockValues(i) \ 1024)
            bits(i * 16 + 6) = IsOdd(blockValues(i) \ 512)
            bits(i * 16 + 7) = IsOdd(blockValues(i) \ 256)
            bits(i * 16 + 8) = IsOdd(blockValues(i) \ 128)
            bits(i * 16 + 9) = IsOdd(blockValues(i) \ 64)
            bits(i * 16 + 10) = IsOdd(blockValues(i) \ 32)
            bits(i * 16 + 11) = IsOdd(blockValues(i) \ 16)
            bits(i * 16 + 12) = IsOdd(blockValues(i) \ 8)
            bits(i * 16 + 13) = IsOdd(blockValues(i) \ 4)
            bits(i * 16 + 14) = IsOdd(blockValues(i) \ 2)
            bits(i * 16 + 15) = IsOdd(blockValues(i))
        Next

        ' The bit stream fills the grid row by row, so column k is not block k: cell (j, k) holds
        ' bit j * blockCount + k.
        ReDim matrix(15, blockCount - 1)
        i = 0
        For j = 0 To 15
            For k = 0 To blockCount - 1
                matrix(j, k) = bits(i)
                i = i + 1
            Next
        Next

        ' The last three columns give 48 header bits, read column by column, so header bit n comes
        ' from row n Mod 16 of header column n \ 16.
        ReDim dataMatrix(15, blockCount - 4)
        ReDim headerBits(47)
        ReDim headerMatrix(15, 2)
        For i = 0 To blockCount - 4
            For j = 0 To 15
                dataMatrix(j, i) = matrix(j, i)
            Next
        Next
        For i = blockCount - 3 To blockCount - 1
            For j = 0 To 15
                headerMatrix(j, i - blockCount + 3) = matrix(j, i)
            Next
        Next

        i = 0
        For j = 0 To 2
            For k = 0 To 15
                headerBits(i) = headerMatrix(k, j)
                i = i + 1
            Next
        Next

        ' Each row needs odd parity overall: the last data column must differ from the XOR of the
        ' row's earlier columns, or -1 is returned.
        For i = 0 To 15
            parity = False
            For j = 0 To UBound(dataMatrix, 2) - 1
                parity = CBool(IIf(parity = dataMatrix(i, j), False, True))
            Next
            If dataMatrix(i, UBound(dataMatrix, 2)) = parity Then Return -1
        Next

        DecodedText = ""
        ' Each data column except the parity column yields one character: its 16 bits, high first,
        ' minus 32768. For example, 32833 gives Chr(65), which is A.
        For i = 0 To UBound(dataMatrix, 2) - 1
            k = 0
            For j = 0 To 15
                If dataMatrix(j, i) Then k = k + (2 ^ (15 - j))
            Next
            k = k - 32768
            DecodedText &= Chr(k)
        Next

        ' Header layout: bits 0–14 hold the start offset in days from a fixed base date, 15–28 the
        ' duration in days, 29–35 SevenBitValue, 36–39 NibbleValue and 40–47 the checksum.
        startDays = 0
        For i = 0 To 14
            If headerBits(i) Then startDays = startDays + (2 ^ (14 - i))
        Next
        StartDate = DateAdd(DateInterval.Day, startDays, DateSerial(2006, 1, 1))

        durationDays = 0
        For i = 0 To 13
            If headerBits(i + 15) Then durationDays = durationDays + (2 ^ (13 - i))
        Next
        ' EndDate counts from the same base date, so it falls durationDays after StartDate.
        EndDate = DateAdd(DateInterval.Day, startDays + durationDays, DateSerial(2006, 1, 1))

        SevenBitValue = 0
        For i = 0 To 6
            If headerBits(i + 29) Then SevenBitValue = SevenBitValue + (2 ^ (6 - i))
        Next

        NibbleValue = 0
        For i = 0 To 3
            If headerBits(i + 36) Then NibbleValue = NibbleValue + (2 ^ (3 - i))
        Next

        checksum = 0
        For i = 0 To 7
            If headerBits(i + 40) Then checksum = checksum + (2 ^ (7 - i))
        Next

        ' The checksum is the low byte of the four header fields plus one; for example, 100 + 30 +
        ' 5 + 2 + 1 = 138.
        If (startDays + durationDays + SevenBitValue + NibbleValue + 1) Mod 256 <> checksum Then Return -2

        result = 0
        Return result
    End Function

    ''' <summary>
    ''' Callers pass a value that is already shifted, so this reads its lowest bit. Block values
    ''' here are never negative.
    ''' </summary>
    Private Function IsOdd(ByVal value As Long) As Boolean
        If value Mod 2 = 1 Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Linear search of keyAlphabet, which Decode fills before calling this. A letter that is not
    ''' found yields 0.
    ''' </summary>
    Private Function AlphabetIndex(ByVal letter As String) As Long
        Dim index As Long = 0
        For i As Long = 0 To 25
            If letter = keyAlphabet(i) Then
                index = i
                Exit For
            End If
        Next
        Return index
    End Function

End Module
