Namespace JSON
    ''' <summary> Json-Convert-Fehlercodes </summary>
    ''' <remarks></remarks>
    Public Class TmxJsonCnvErrCodes
        ''' <summary> o.k. </summary>
        ''' <remarks></remarks>
        Public Const cErrNoError As Integer = 0
        ''' <summary> Internal Error </summary>
        ''' <remarks></remarks>
        Public Const cErrInternal As Integer = 100
        ''' <summary> Parameterfehler </summary>
        ''' <remarks></remarks>
        Public Const cErrParamMis As Integer = 200
    End Class
End Namespace
