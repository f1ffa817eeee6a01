' Carries the access data checked for one user of one client: database ids, user and client keys,
' a password hash, a validity window clamped to DATEMIN..DATEMAX, role flags and a dictionary of
' named rights. The item identifies itself to list handlers through getKey as user name, '@' and
' client key, so 'user1' of client 'K7' gives 'user1@K7'. It copies or transports itself through
' TmxSerialiser and returns Nothing or an empty string when that fails. TmxUsrRightInfoItem holds
' one right with its own window and its Granted and Denied flags. TmxUsrRightInfoDict keys rights
' by name, lets a denial win when a name is added twice, and answers HasRight for a given moment.
Imports System.Data.SqlClient ' Access to Data base

Imports WelteNor.Common.DataAcc.TlvHandling
Imports WelteNor.Common.DataAcc.Info
Imports WelteNor.Common.Tools.Misc

Namespace TControling.TmxKdCtrl.DataTransfObj

    '*******************************************************************************
    '===============================================================================
    '===============================================================================
    <Serializable(), WelteNor.Common.TmxCodeInfoAttribute("John Doe", "10.08.2010", "0.1.0", LastChangeDesc:="")> _
    Public Class TmxUsrChkAccItem
        Implements ITmxSvrLstHdlrItemTypes


        ''' <summary>
        ''' Bounds for ValidFrom and ValidUpTo; the defaults below leave the window open from
        ''' DATEMIN to DATEMAX until it is set.
        ''' </summary>
        Private Const DATEMAX As DateTime = #1/1/2100#
        Private Const DATEMIN As DateTime = #1/1/1900#

        Private _ID As Int32
        Private _fkCltId As Int32
        ''' <summary>
        ''' Client key and user name together form the list key returned by getKey.
        ''' </summary>
        Private _CltKdId As String = String.Empty
        Private _UsrNme As String = String.Empty
        Private _From As DateTime = DATEMIN
        Private _UpTo As DateTime = DATEMAX
        Private _PwdHash As String = String.Empty 'Pwd hash to check user
        Private _Locked As Boolean = False
        Private _Deleted As Boolean = False
        Private _IsClientSvr As Boolean = False
        Private _IsTimSvr As Boolean = False
        Private _IsAdmin As Boolean = False 'Admin Data|DB
        Private _IsDbAdmin As Boolean = False 'Db admin only
        Private _IsBckUpAdm As Boolean = False 'Bck only
        Private _IsHelpDesk As Boolean = False
        ''' <summary>
        ''' Starts at DATEMIN; unlike the DataTime of a right, it is not clamped when set.
        ''' </summary>
        Private _DataTime As Date = DATEMIN
        'Rights
        Private _Rights As New TmxUsrRightInfoDict


        Public Property ID() As Int32
            Get
                Return _ID
            End Get
            Set(ByVal value As Int32)
                _ID = value
            End Set
        End Property


        Public Property fkCltID() As Int32
            Get
                Return _fkCltId
            End Get
            Set(ByVal value As Int32)
                _fkCltId = value
            End Set
        End Property


        ''' <summary>
        ''' Trimmed, and Nothing becomes empty, so getKey never sees surrounding spaces or Nothing.
        ''' </summary>
        Public Property ClientKdID() As String
            Get
                Return _CltKdId
            End Get
            Set(ByVal value As String)
                _CltKdId = (String.Empty & value).Trim
            End Set
        End Property


        ''' <summary>
        ''' Same normalisation as ClientKdID, so ' user1 ' and 'user1' give the same getKey result.
        ''' </summary>
        Public Property UserName() As String
            Get
                Return _UsrNme
            End Get
            Set(ByVal value As String)
                _UsrNme = (String.Empty & value).Trim
            End Set
        End Property


        ''' <summary>
        ''' Values outside DATEMIN..DATEMAX are clamped, so a date in the year 1800 becomes DATEMIN.
        ''' Nothing here keeps ValidFrom at or before ValidUpTo.
        ''' </summary>
        Public Property ValidFrom() As DateTime
            Get
                Return _From
            End Get
            Set(ByVal value As DateTime)
                If value < DATEMIN Then
                    value = DATEMIN
                ElseIf value > DATEMAX Then
                    value = DATEMAX
                End If
                _From = value
            End Set
        End Property

        ''' <summary>
        ''' Clamped like ValidFrom; the DATEMAX default leaves the end of the window open.
        ''' </summary>
        Public Property ValidUpTo() As DateTime
            Get
                Return _UpTo
            End Get
            Set(ByVal value As DateTime)
                If value < DATEMIN Then
                    value = DATEMIN
                ElseIf value > DATEMAX Then
                    value = DATEMAX
                End If
                _UpTo = value
            End Set
        End Property


        ''' <summary>
        ''' Stored as given apart from trimming; Nothing becomes empty.
        ''' </summary>
        Public Property PwdHash() As String
            Get
                Return _PwdHash
            End Get
            Set(ByVal value As String)
                _PwdHash = (String.Empty & value).Trim
            End Set
        End Property


        Public Property Locked() As Boolean
            Get
                Return _Locked
            End Get
            Set(ByVal value As Boolean)
                _Locked = value
            End Set
        End Property


        Public Property Deleted() As Boolean
            Get
                Return _Deleted
            End Get
            Set(ByVal value As Boolean)
                _Deleted = value
            End Set
        End Property


        ''' <summary>
        ''' The role flags are independent Booleans; nothing here stops several of them being True
        ''' together.
        ''' </summary>
        Public Property IsCltSvr() As Boolean
            Get
                Return _IsClientSvr
            End Get
            Set(ByVal value As Boolean)
                _IsClientSvr = value
            End Set
        End Property


        Public Property IsTimSvr() As Boolean
            Get
                Return _IsTimSvr
            End Get
            Set(ByVal value As Boolean)
                _IsTimSvr = value
            End Set
        End Property


        Public Property IsAdmin() As Boolean
            Get
                Return _IsAdmin
            End Get
            Set(ByVal value As Boolean)
                _IsAdmin = value
            End Set
        End Property


        Public Property IsAdminDB() As Boolean
            Get
                Return _IsDbAdmin
            End Get
            Set(ByVal value As Boolean)
                _IsDbAdmin = value
            End Set
        End Property


        Public Property IsAdminBck() As Boolean
            Get
                Return _IsBckUpAdm
            End Get
            Set(ByVal value As Boolean)
                _IsBckUpAdm = value
            End Set
        End Property


        Public Property IsHelpDesk() As Boolean
            Get
                Return _IsHelpDesk
            End Get
            Set(ByVal value As Boolean)
                _IsHelpDesk = value
            End Set
        End Property


        ''' <summary>
        ''' Stored as given, without the DATEMIN..DATEMAX clamp that the window properties apply.
        ''' </summary>
        Public Property DataTime() As Date
            Get
                Return _DataTime
            End Get
            Set(ByVal value As Date)
                _DataTime = value
            End Set
        End Property


        ''' <summary>
        ''' Returns the one dictionary created with the item, so changes made through it affect this
        ''' item directly; the reference itself cannot be replaced.
        ''' </summary>
        Public ReadOnly Property Rights() As TmxUsrRightInfoDict
            Get
                Return _Rights
            End Get
        End Property 'Rights


        '-------------------------------------------------------------------------------

        Public Function getKey() As String Implements ITmxSvrLstHdlrItemTypes.getKey
            'Unique key for AListSortHandler
            Return _UsrNme & "@" & _CltKdId
        End Function

        ''' <summary>
        ''' Copy made by TmxSerialiser.CloneObject. Any failure returns Nothing instead of throwing,
        ''' so callers must check for Nothing.
        ''' </summary>
        Public Function MyClone() As TmxUsrChkAccItem
            Dim R As TmxUsrChkAccItem
            Try
                R = TmxSerialiser.CloneObject(Me)
            Catch ex As Exception
                R = Nothing
            End Try
            Return R
        End Function 'MyClone

        ''' <summary>
        ''' Serialises the item with TmxSerialiser and encodes the bytes as Base64 text; any failure
        ''' gives an empty string.
        ''' </summary>
        Public Function MyCloneB64Str() As String
            Dim R As String
            Try
                R = System.Convert.ToBase64String(TmxSerialiser.SerializeObj(Me))
            Catch ex As Exception
                R = String.Empty
            End Try
            Return R
        End Function 'MyCloneB64Str


        ''' <summary>
        ''' Passes the text to TmxSerialiser.DeserializeObj unchanged; any exception gives Nothing
        ''' instead of being thrown.
        ''' </summary>
        Public Overloads Shared Function Deserial(ByVal B64Str As String) As TmxUsrChkAccItem
            Dim R As TmxUsrChkAccItem
            Try
                R = TmxSerialiser.DeserializeObj(B64Str)
            Catch ex As Exception
                R = Nothing
            End Try
            Return R
        End Function


        ''' <summary>
        ''' Same as the text overload, for raw serialised bytes.
        ''' </summary>
        Public Overloads Shared Function Deserial(ByVal Data() As Byte) As TmxUsrChkAccItem
            Dim R As TmxUsrChkAccItem
            Try
                R = TmxSerialiser.DeserializeObj(Data)
            Catch ex As Exception
                R = Nothing
            End Try
            Return R
        End Function

    End Class


    ''' <summary>
    ''' One named right with its own validity window and two separate flags. HasRight reads only
    ''' Denied and the window, while the dictionary's Add also looks at Granted.
    ''' </summary>
    <Serializable(), WelteNor.Common.TmxCodeInfoAttribute("John Doe", "10.08.2010", "0.1.0", LastChangeDesc:="")> _
    Public Class TmxUsrRightInfoItem

        ''' <summary>
        ''' Same clamp bounds as in TmxUsrChkAccItem, used here by ValidFrom, ValidUpTo and
        ''' DataTime.
        ''' </summary>
        Private Const DATEMAX As Date = #1/1/2100#
        Private Const DATEMIN As Date = #1/1/1900#

        Private _ID As Int32
        Private _fkRgtID As Int32
        Private _RightName As String = String.Empty
        ''' <summary>
        ''' The window starts open, from DATEMIN to DATEMAX, until ValidFrom and ValidUpTo are set;
        ''' a date that is not set leaves its end of the window open.
        ''' </summary>
        Private _From As Date = DATEMIN
        Private _UpTo As Date = DATEMAX
        ''' <summary>
        ''' A new item starts not granted and denied, so a right built with the parameterless
        ''' constructor fails HasRight until Denied is cleared.
        ''' </summary>
        Private _Granted As Boolean = False
        Private _Denied As Boolean = True
        Private _DataTime As Date = DATEMIN


        Public Sub New()
        End Sub


        ''' <summary>
        ''' Granted and Denied are set as opposites here, so the right is either usable or blocked.
        ''' </summary>
        Public Sub New(ByVal xRightName As String, _
                       ByVal xGranted As Boolean)
            RightName = xRightName
            Granted = xGranted
            Denied = Not xGranted
        End Sub

        ''' <summary>
        ''' ValidFrom keeps its DATEMIN default, so the stored window runs from 1/1/1900 up to
        ''' xValidUpTo.
        ''' </summary>
        Public Sub New(ByVal xRightName As String, _
                       ByVal xValidUpTo As Date, _
                       ByVal xGranted As Boolean)
            RightName = xRightName
            ValidUpTo = xValidUpTo
            Granted = xGranted
            Denied = Not xGranted
        End Sub

        ''' <summary>
        ''' Both flags are taken as given; Granted False with Denied False still passes HasRight
        ''' inside the window, because only Denied is checked there.
        ''' </summary>
        Public Sub New(ByVal xRightName As String, _
                       ByVal xGranted As Boolean, _
                       ByVal xDenied As Boolean)
            RightName = xRightName
            Granted = xGranted
            Denied = xDenied
        End Sub

        Public Sub New(ByVal xRightName As String, _
                       ByVal xValidUpTo As Date, _
                       ByVal xGranted As Boolean, _
                       ByVal xDenied As Boolean)
            RightName = xRightName
            ValidUpTo = xValidUpTo
            Granted = xGranted
            Denied = xDenied
        End Sub

        ''' <summary>
        ''' Both window ends go through the clamping setters, which do not compare the two ends with
        ''' each other.
        ''' </summary>
        Public Sub New(ByVal xRightName As String, _
                       ByVal xValidFrom As Date, _
                       ByVal xValidUpTo As Date, _
                       ByVal xGranted As Boolean, _
                       ByVal xDenied As Boolean)
            RightName = xRightName
            ValidFrom = xValidFrom
            ValidUpTo = xValidUpTo
            Granted = xGranted
            Denied = xDenied
        End Sub

        Public Sub New(ByVal xRightName As String, _
                       ByVal xValidFrom As Date, _
                       ByVal xValidUpTo As Date, _
                       ByVal xGranted As Boolean, _
                       ByVal xDenied As Boolean, _
                       ByVal xDatatime As Date)
            RightName = xRightName
            ValidFrom = xValidFrom
            ValidUpTo = xValidUpTo
            Granted = xGranted
            Denied = xDenied
            DataTime = xDatatime
        End Sub

        ''' <summary>
        ''' Also sets ID and fkRighID; DataTime stays DATEMIN unless the overload below is used.
        ''' </summary>
        Public Sub New(ByVal xID As Int32, _
                       ByVal xRgtID As Int32, _
                       ByVal xRightName As String, _
                       ByVal xValidFrom As Date, _
                       ByVal xValidUpTo As Date, _
                       ByVal xGranted As Boolean, _
                       ByVal xDenied As Boolean)
            ID = xID
            fkRighID = xRgtID
            RightName = xRightName
            ValidFrom = xValidFrom
            ValidUpTo = xValidUpTo
            Granted = xGranted
            Denied = xDenied
        End Sub

        Public Sub New(ByVal xID As Int32, _
                       ByVal xRgtID As Int32, _
                       ByVal xRightName As String, _
                       ByVal xValidFrom As Date, _
                       ByVal xValidUpTo As Date, _
                       ByVal xGranted As Boolean, _
                       ByVal xDenied As Boolean, _
                       ByVal xDatatime As Date)
            ID = xID
            fkRighID = xRgtID
            RightName = xRightName
            ValidFrom = xValidFrom
            ValidUpTo = xValidUpTo
            Granted = xGranted
            Denied = xDenied
            DataTime = xDatatime
        End Sub


        Public Property ID() As Int32
            Get
                Return _ID
            End Get
            Set(ByVal value As Int32)
                _ID = value
            End Set
        End Property

        Public Property fkRighID() As Int32
            Get
                Return _fkRgtID
            End Get
            Set(ByVal value As Int32)
                _fkRgtID = value
            End Set
        End Property


        ''' <summary>
        ''' Trimmed, and Nothing becomes empty. TmxUsrRightInfoDict stores the right under this
        ''' value, so ' read ' and 'read' use the same key.
        ''' </summary>
        Public Property RightName() As String
            Get
                Return _RightName
            End Get
            Set(ByVal value As String)
                _RightName = (String.Empty & value).Trim
            End Set
        End Property


        Public Property ValidFrom() As Date
            Get
                Return _From
            End Get
            Set(ByVal value As Date)
                If value < DATEMIN Then
                    value = DATEMIN
                ElseIf value > DATEMAX Then
                    value = DATEMAX
                End If
                _From = value
            End Set
        End Property


        Public Property ValidUpTo() As Date
            Get
                Return _UpTo
            End Get
            Set(ByVal value As Date)
                If value < DATEMIN Then
                    value = DATEMIN
                ElseIf value > DATEMAX Then
                    value = DATEMAX
                End If
                _UpTo = value
            End Set
        End Property


        Public Property Granted() As Boolean
            Get
                Return _Granted
            End Get
            Set(ByVal value As Boolean)
                _Granted = value
            End Set
        End Property

        Public Property Denied() As Boolean
            Get
                Return _Denied
            End Get
            Set(ByVal value As Boolean)
                _Denied = value
            End Set
        End Property


        ''' <summary>
        ''' Clamped to DATEMIN..DATEMAX, like the two window ends.
        ''' </summary>
        Public Property DataTime() As Date
            Get
                Return _DataTime
            End Get
            Set(ByVal value As Date)
                If value < DATEMIN Then
                    value = DATEMIN
                ElseIf value > DATEMAX Then
                    value = DATEMAX
                End If
                _DataTime = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Rights keyed by RightName, with an Add overload that resolves duplicate names and HasRight
    ''' lookups that accept several names separated by semicolons.
    ''' </summary>
    <Serializable(), WelteNor.Common.TmxCodeInfoAttribute("John Doe", "10.08.2010", "0.1.0", LastChangeDesc:="")> _
    Public Class TmxUsrRightInfoDict
        Inherits Dictionary(Of String, TmxUsrRightInfoItem)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Binary serialisation rebuilds a Dictionary through this constructor, so the subclass
        ''' needs it to be deserialised.
        ''' </summary>
        Public Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(Info, Context)
        End Sub

        ''' <summary>
        ''' Adds or merges one right and never throws; any exception, such as one from a Nothing
        ''' argument, is swallowed.
        ''' </summary>
        Public Overloads Sub Add(ByVal Right As TmxUsrRightInfoItem)
            Try
                TmxTools.SwapDates(Right.ValidFrom, Right.ValidUpTo)
                ' For a duplicate name, a new denial always replaces the stored item. A new
                ' non-denied item replaces it only when the stored one is Granted; otherwise the
                ' stored item stays. So a stored denied right is kept when a granted one arrives,
                ' while a stored granted right is replaced by a newer granted one.
                If ContainsKey(Right.RightName) Then
                    Dim X As TmxUsrRightInfoItem = Item(Right.RightName)
                    If Right.Denied Then
                        Item(Right.RightName) = Right
                    ElseIf X.Granted Then
                        Item(Right.RightName) = Right
                    End If
                Else
                    ' The first right with this name is stored under its trimmed RightName.
                    MyBase.Add(Right.RightName, Right)
                End If
            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Checks against the current local time from Now.
        ''' </summary>
        Public Function HasRight(ByVal RightName As String) As Boolean
            Return HasRight(RightName, Now)
        End Function

        Public Function HasRight(ByVal RightName As String, _
        ByVal [Date] As Date) As Boolean
            Try
                Dim B As Boolean = False
                ' Several names may be given as 'a;b'. The parts are not trimmed, so 'a; b' looks
                ' up ' b', which no trimmed RightName matches.
                Dim RightNames() As String = RightName.Split(";".ToCharArray)
                ' The first listed name that exists decides the result and stops the loop, even
                ' when that right fails. With 'a;b', a stored but denied 'a' gives False even if
                ' 'b' would pass, while a missing 'a' lets 'b' decide.
                For Each RNm As String In RightNames
                    If ContainsKey(RNm) Then
                        Dim RightInfo As TmxUsrRightInfoItem = Item(RNm)
                        ' A denied right gives False; otherwise the validity window decides. Both
                        ' bounds are inclusive and include the time of day. With ValidUpTo =
                        ' 31.12.2020 00:00, a check at 31.12.2020 10:00 gives False.
                        B = ((Not RightInfo.Denied) And (RightInfo.ValidFrom <= [Date]) And (RightInfo.ValidUpTo >= [Date]))
                        Exit For
                    Else
                        B = False
                    End If
                Next
                Return B
                '-----------------------------
            Catch ex As Exception
                ' A Nothing RightName makes Split throw, and that exception ends here as False.
                Return False
            End Try
        End Function

    End Class

End Namespace
