Namespace JSON.Milavio
    ''' <summary> Info object that a <see cref="TmxJsStResp">TmxJsStResp</see> answer carries
    ''' as its MyValue </summary>
    Public Interface ITmxSemtrJSobj
    End Interface
End Namespace
