''' <summary>
''' Defines a value type that pairs an integer ID with two trimmed strings, two tables of fixed
''' constants, and an event-args class that carries progress information to handlers along with an
''' abort flag that they can set. The structure's properties make sure the ID never drops below -1
''' and that neither string reads back as Nothing. The constant tables and the event-args class
''' share no state with the structure or with each other. Each event-args instance keeps only its
''' own values.
''' </summary>
Friend Structure QuavitoMainSelectItems
    Private _ID As Integer
    Private _FctDesc, _Text As String

    Friend Sub New(ByVal xID As Integer)
        Me.ID = xID
        Me.Text = String.Empty
        ' The field is set directly rather than through FunctionDescr, but the result matches,
        ' because the setter would also store an empty string.
        Me._FctDesc = String.Empty
    End Sub

    Friend Sub New(ByVal xID As Integer, ByVal xText As String)
        Me.ID = xID
        Me.Text = xText
        Me._FctDesc = String.Empty
    End Sub

    Friend Sub New(ByVal xID As Integer, ByVal xText As String, ByVal xFctDescr As String)
        Me.ID = xID
        Me.Text = xText
        Me.FunctionDescr = xFctDescr
    End Sub

    ''' <summary>
    ''' Setting a value below -1 stores -1, so -5 becomes -1 while -1 and 0 pass unchanged. A
    ''' structure created without arguments keeps the default 0.
    ''' </summary>
    Friend Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal Value As Integer)
            If Value < -1 Then
                _ID = -1
            Else
                _ID = Value
            End If
        End Set
    End Property

    Friend Property FunctionDescr() As String
        Get
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so
            ' the getter returns an empty string even for a default instance whose field was never
            ' set.
            Return (String.Empty & _FctDesc).Trim
        End Get
        Set(ByVal Value As String)
            ' The value is trimmed on write as well, so "  Kasse " is stored as "Kasse" and
            ' Nothing is stored as an empty string.
            Me._FctDesc = (String.Empty & Value).Trim
        End Set
    End Property

    Friend Property Text() As String
        Get
            Return (String.Empty & _Text).Trim
        End Get
        Set(ByVal Value As String)
            Me._Text = (String.Empty & Value).Trim
        End Set
    End Property
End Structure

Friend Class QuavitoSelFctnConsts
    ''' <summary>
    ''' All values are distinct and fall into three bands, 0 to 5, 100 to 116, and the single value
    ''' 999, so they can serve as separate Select Case labels.
    ''' </summary>
    Friend Const FCTSEL_AllTasks As Integer = 0
    Friend Const FCTSEL_FhrAbr As Integer = 1
    Friend Const FCTSEL_FzgAkt As Integer = 2
    Friend Const FCTSEL_KassenBuch As Integer = 3
    Friend Const FCTSEL_FhrAusw As Integer = 4
    Friend Const FCTSEL_FzgAusw As Integer = 5

    Friend Const FCTSEL_BenAnAb As Integer = 100
    Friend Const FCTSEL_BenVerw As Integer = 101
    Friend Const FCTSEL_StammdFzg As Integer = 102
    Friend Const FCTSEL_StammdKasse As Integer = 103
    Friend Const FCTSEL_StammdPers As Integer = 104

    Friend Const FCTSEL_ProgEinst As Integer = 105
    Friend Const FCTSEL_ProgUpd As Integer = 106
    Friend Const FCTSEL_OnlineHelp As Integer = 107
    Friend Const FCTSEL_Schichtzettel As Integer = 108
    Friend Const FCTSEL_BearbJahrWechsel As Integer = 109
    Friend Const FCTSEL_DatenExport As Integer = 110
    Friend Const FCTSEL_ChgePdw As Integer = 111
    Friend Const FCTSEL_ClientCommData As Integer = 112
    Friend Const FCTSEL_ClientTermine As Integer = 113
    Friend Const FCTSEL_FhrBLhn As Integer = 114
    Friend Const FCTSEL_FhrAppAcc As Integer = 115
    Friend Const FCTSEL_KassenExport As Integer = 116

    ''' <summary>
    ''' This value is the highest one and lies well outside the other two bands.
    ''' </summary>
    Friend Const FCTSEL_XXXEnde As Integer = 999
End Class

Friend Class QuavitoRightNames
    ''' <summary>
    ''' This is the only key without the backslash-separated path form. Every other key begins with
    ''' the same FtClt\1.0 prefix.
    ''' </summary>
    Friend Const cRghtLoaded As String = "Loaded"
    Friend Const cRghtShiftOnline As String = "FtClt\1.0\Shift\DsplOnl"
    Friend Const cRghtShiftSpec As String = "FtClt\1.0\Shift\HdlSpec"
    Friend Const cRghtShiftChgDrv As String = "FtClt\1.0\Shift\ChgeDrv"
    Friend Const cRghtShiftRepair As String = "FtClt\1.0\Shift\Repair"
    Friend Const cRghtExprtInSiKa As String = "FtClt\1.0\Exprt\Dta\Insika"
    Friend Const cRghtExprtShtPDF As String = "FtClt\1.0\Exprt\PDF\ShtPdf"
    Friend Const cRghtExprtBrkPDF As String = "FtClt\1.0\Exprt\PDF\BrkPdf"
    Friend Const cRghtExprtCsvTC As String = "FtClt\1.0\Exprt\CSV\TxiCom"
    Friend Const cRghtExprtDtaRaw As String = "FtClt\1.0\Exprt\Dta\RawDta"
    Friend Const cRghtExprtCsvUni As String = "FtClt\1.0\Exprt\CSV\Univrs"
    Friend Const cRghtExprtCsvExc As String = "FtClt\1.0\Exprt\CSV\ExclDE"
    Friend Const cRghtDrvAccount As String = "FtClt\1.0\Drv\Account"
    Friend Const cRghtDrvCtrlTot As String = "FtClt\1.0\Drv\Ctrl\Total"
    Friend Const cRghtDrvCtrlSht As String = "FtClt\1.0\Drv\Ctrl\Shift"
    Friend Const cRghtDrvStdPay As String = "FtClt\1.0\Drv\Std\PaymCmm"
    Friend Const cRghtDrvStdBrt As String = "FtClt\1.0\Drv\Std\PaymBrt"
    Friend Const cRghtDrvAppAcc As String = "FtClt\1.0\Drv\App\WebAcc"
    Friend Const cRghtCarCtrlAct As String = "FtClt\1.0\Car\Ctrl\Activity"
    Friend Const cRghtCarCtrlTOD As String = "FtClt\1.0\Car\Ctrl\TurnOvDay"
    Friend Const cRghtCarCtrlSht As String = "FtClt\1.0\Car\Ctrl\Shift"
    Friend Const cRghtCarCtrlTot As String = "FtClt\1.0\Car\Ctrl\Total"
    Friend Const cRghtCarCtrlEmpKm As String = "FtClt\1.0\Car\Chck\EmpKM"

    Friend Const cRghtDrvAppBreak As String = "FtClt\1.0\Drv\App\WebBreak"
    Friend Const cRghtDrvAppStats As String = "FtClt\1.0\Drv\App\WebStat"
    Friend Const cRghtDrvAppEdits As String = "FtClt\1.0\Drv\App\WebEdit"
End Class

Friend Class QuavitoDataProgressEventArgs
    Inherits EventArgs

    Private _Progress As Weltenor.Common.FktHdl.TmxProgressInfo
    ''' <summary>
    ''' Abort is the only member that can still be written after construction, so it is the only
    ''' value a handler can pass back through these arguments.
    ''' </summary>
    Private _Abort As Boolean = False
    Private _ShowDataSpeed As Boolean = False
    Private _DataText As String = String.Empty

    ''' <summary>
    ''' This constructor leaves ShowDataSpeed False and DataText empty.
    ''' </summary>
    Friend Sub New(ByVal Prgr As Weltenor.Common.FktHdl.TmxProgressInfo)
        _Progress = Prgr
    End Sub

    Friend Sub New(ByVal Prgr As Weltenor.Common.FktHdl.TmxProgressInfo, _
                   ByVal ShowSpeed As Boolean, _
                   ByVal DText As String)
        _Progress = Prgr
        _ShowDataSpeed = ShowSpeed
        ' Nothing becomes an empty string and surrounding whitespace is removed, so " 3 MB " is
        ' stored as "3 MB".
        _DataText = (String.Empty & DText).Trim
    End Sub

    Friend ReadOnly Property Progress() As Weltenor.Common.FktHdl.TmxProgressInfo
        Get
            Return _Progress
        End Get
    End Property

    Friend ReadOnly Property ShowDataSpeed() As Boolean
        Get
            Return _ShowDataSpeed
        End Get
    End Property

    Friend ReadOnly Property DataText() As String
        Get
            Return _DataText
        End Get
    End Property

    Friend Property Abort() As Boolean
        Get
            Return _Abort
        End Get
        Set(ByVal value As Boolean)
            _Abort = value
        End Set
    End Property
End Class
