Namespace DEX

    ''' <summary>
    ''' ISO and Unicode encodings each come in Val and Kompl variants, and 5 is binary. Keep the
    ''' numbers fixed.
    ''' </summary>
    Public Enum KsDexHeaderEncoding

        ISO_8859 = 0
        ISO_8859_B64_Val = 1
        ISO_8859_B64_Kompl = 2
        Unicode16_Val = 3
        Unicode16_Kompl = 4
        BinaryHeaderCont = 5
        ''' <summary>The server names the plain ISO header so.</summary>
        Plain = ISO_8859

    End Enum

End Namespace
