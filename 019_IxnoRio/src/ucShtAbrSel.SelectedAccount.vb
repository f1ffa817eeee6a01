Partial Public Class ucShtAbrSel

    ''' <summary>
    ''' The account chosen on this page for the summary step (ucFhrAbr declares one for step 6).
    ''' </summary>
    Friend Class TmxAbrSelectedAccountTmp
    End Class

End Class
