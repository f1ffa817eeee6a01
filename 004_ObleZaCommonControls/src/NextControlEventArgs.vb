''' <summary>
''' Carries the direction of a NextControl request: True, the default of the parameterless
''' constructor, means forward, and False means backward.
''' </summary>
Public Class NextControlEventArgs

    Inherits EventArgs

    Private mBooNext As Boolean = True

    Public Sub New()

        MyBase.New()

    End Sub

    Public Sub New(ByVal NextControl As Boolean)

        MyBase.New()

        mBooNext = NextControl

    End Sub

    Public ReadOnly Property NextControl() As Boolean
        Get
            Return mBooNext
        End Get
    End Property

End Class
