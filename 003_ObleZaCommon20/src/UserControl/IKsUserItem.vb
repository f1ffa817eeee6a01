' Declares the members a user object must offer: identity and password properties, two date
' properties, lock and admin flags, right checks by name or numeric ID, validity checks, and
' conversion to and from a KsDataRow.
Imports ObleZa.Common20.Data


Namespace UserControl

    Public Interface IKsUserItem

        Property UserID As Integer
        Property UserName As String
        Property UserKey As String
        Property RealName As String

        Property UserPwd As String
        Property ValidFrom As Date
        Property ValidUpTo As Date

        ''' <summary>
        ''' Each right check comes with and without a date; the interface leaves it to
        ''' implementations which date the dateless forms use.
        ''' </summary>
        Function HasRight(ByVal RightName As String, ByVal DteTme As Date) As Boolean
        Function HasRight(ByVal RightName As String) As Boolean
        Function HasRight(ByVal RghtID As Integer, ByVal DteTme As Date) As Boolean
        Function HasRight(ByVal RghtID As Integer) As Boolean

        Property UserLocked As Boolean
        Property UserIsAdmn As Boolean

        Function UsrIsValid() As Boolean
        Function UsrIsValid(ByVal DteTme As Date) As Boolean

        Function FromKsData(ByVal Row As KsDataRow) As Boolean
        ''' <summary>
        ''' Row is passed ByRef, so an implementation may replace the caller's row object rather
        ''' than only fill it.
        ''' </summary>
        Function ToKsData(ByRef Row As KsDataRow) As Boolean

    End Interface

End Namespace
