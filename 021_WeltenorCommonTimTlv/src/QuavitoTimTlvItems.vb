''' <summary>
''' Splits a TIM byte block into its top-level tag-length-value items (tag byte, one length byte,
''' value) and reads the BCD date and time items of the TIM records.
''' </summary>
Friend Module QuavitoTimTlvItems

    ''' <summary> Each item holds tag, length and value, as FromTLV expects them. A length that
    ''' runs past the end throws. </summary>
    Friend Function SplitTlv(ByVal Data() As Byte) As List(Of Byte())
        Dim tItems As New List(Of Byte())
        Dim tPos As Integer = 0
        Do While tPos < Data.GetUpperBound(0)
            Dim tLen As Integer = Data(tPos + 1)
            Dim tItem(tLen + 1) As Byte
            Array.Copy(Data, tPos, tItem, 0, tLen + 2)
            tItems.Add(tItem)
            tPos += tLen + 2
        Loop
        Return tItems
    End Function

    ''' <summary> The value bytes of one item (without tag and length). </summary>
    Friend Function TlvValue(ByVal Item() As Byte) As Byte()
        Dim tVal(Item.Length - 3) As Byte
        Array.Copy(Item, 2, tVal, 0, tVal.Length)
        Return tVal
    End Function

    ''' <summary> Date (BCD yyyyMMdd) and time (BCD HHmmss, or HHmm without seconds) of a TIM
    ''' record. A missing time gives midnight. </summary>
    Friend Function BcdDateTime(ByVal DateItem As IxlaLinBcdUnsigned, ByVal TimeItem As IxlaLinBcdUnsigned) As Date
        Dim tDte As String = DateItem.DecValue.ToString().PadLeft(8, "0"c)
        Dim tRet As New Date(Integer.Parse(tDte.Substring(0, 4)), Integer.Parse(tDte.Substring(4, 2)), Integer.Parse(tDte.Substring(6, 2)))
        If TimeItem Is Nothing Then Return tRet
        Dim tTme As String = TimeItem.DecValue.ToString()
        If tTme.Length <= 4 Then tTme = tTme.PadLeft(4, "0"c) & "00" Else tTme = tTme.PadLeft(6, "0"c)
        Return tRet.Add(New TimeSpan(Integer.Parse(tTme.Substring(0, 2)), Integer.Parse(tTme.Substring(2, 2)), Integer.Parse(tTme.Substring(4, 2))))
    End Function

End Module
