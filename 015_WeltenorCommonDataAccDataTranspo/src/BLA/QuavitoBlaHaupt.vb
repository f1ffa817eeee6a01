' Holds one record with an employee, a type, a period, turnover and amount totals, draft and
' reversal flags, and two PDF streams, along with two child lists of day items and detail items.
' The class only stores values. Nothing here loads, saves or checks data, so callers fill the
' properties and lists and read them back. The edit date is converted to UTC when it is assigned,
' and the metadata timestamp is fixed when the object is constructed. The child lists are created
' with the object and handed out by reference, so callers change their contents in place.
Namespace BLA

    Public Class QuavitoBlaHaupt

#Region "must"

        ' ID             bigint not null identity(1,1)
        ' fkTypeID       tinyint not null   -Brutto/Netto
        ' fkEmplID       int not null

#End Region

        ''' <summary>
        ''' Column name strings paired with the fields below; none of the properties in this class
        ''' refer to them, so editing one here changes no property behavior.
        ''' </summary>
        Private Const cNmeID As String = "ID"
        Private Const cNmefkStorno As String = "fkStorno"
        Private Const cNmefkTypeID As String = "fkTypeID"
        Private Const cNmefkEmplID As String = "fkEmplID"
        Private Const cNmeEditDate As String = "EditDate"
        Private Const cNmeFrom As String = "From"
        Private Const cNmeUpTo As String = "UpTo"
        Private Const cNmeTurnOverN As String = "TurnOverN"
        Private Const cNmeTurnOverB As String = "TurnOverB"
        Private Const cNmeAmountTot As String = "AmountTot"
        Private Const cNmeAmountFree As String = "AmountFree"
        Private Const cNmeAmountSocCare As String = "AmountSocCare"
        Private Const cNmePercFee As String = "PercFee"
        Private Const cNmePercGross As String = "PercGross"
        Private Const cNmeIsDraft As String = "IsDraft"
        Private Const cNmePdfGrossPaym As String = "PdfGrossPaym"
        Private Const cNmePdfTimeSheet As String = "PdfTimeSheet"
        ' -- message context data
        Private Const cNmeDataUser As String = "DataUser"
        Private Const cNmeDataComp As String = "DataComp"
        Private Const cNmeDataProg As String = "DataProg"
        Private Const cNmeDataTime As String = "DataTime"

        Private _ID As Integer
        Private _fkStorno As Integer
        ''' <summary>
        ''' _IsStorno and _fkStorno are stored independently; setting one never updates the other,
        ''' so callers have to keep the two consistent themselves.
        ''' </summary>
        Private _IsStorno As Boolean
        Private _fkTypeID As Integer
        Private _fkEmplID As Integer
        Private _EditDate As Date
        Private _From As Date
        Private _UpTo As Date
        Private _TurnOverN As Decimal
        Private _TurnOverB As Decimal

        Private _AmountTot As Decimal 'BetrGes    money
        Private _AmountFree As Decimal 'BetrFrei   money
        Private _AmountSocCare As Decimal 'BetrSV      money
        Private _PercFee As Decimal 'ProzentLohn money
        Private _PercGross As Boolean 'ProvisionZhlg boolean
        Private _IsDraft As Boolean 'IsEntwurf  boolean
        Private _PdfGrossPaym As IO.MemoryStream
        Private _PdfTimeSheet As IO.MemoryStream
        ' -- Metadata ---
        Private _DataUser As Integer
        ''' <summary>
        ''' Both start as empty strings rather than Nothing, so DataComp and DataProg return a
        ''' string even before anything is assigned.
        ''' </summary>
        Private _DataComp As String = String.Empty
        Private _DataProg As String = String.Empty
        ''' <summary>
        ''' Captured as local time when the object is created and never changed afterwards, since
        ''' DataTime has no setter; unlike EditDate it is not converted to UTC.
        ''' </summary>
        Private _DataTime As Date = Now

        ''' <summary>
        ''' Both lists exist from construction, so BLAtage and BLAdetails never return Nothing and
        ''' callers add or remove items on the returned list itself.
        ''' </summary>
        Private _ListTage As New List(Of QuavitoBlaTage)
        Private _ListDets As New List(Of QuavitoBlaDetails)

        Public Property ID() As Integer
            Get
                Return _ID
            End Get
            Set(ByVal value As Integer)
                _ID = value
            End Set
        End Property


        Public Property fkStorno() As Integer
            Get
                Return _fkStorno
            End Get
            Set(ByVal value As Integer)
                _fkStorno = value
            End Set
        End Property

        Public Property fkTypID() As Integer
            Get
                Return _fkTypeID
            End Get
            Set(ByVal value As Integer)
                _fkTypeID = value
            End Set
        End Property

        Public Property fkPersID() As Integer
            Get
                Return _fkEmplID
            End Get
            Set(ByVal value As Integer)
                _fkEmplID = value
            End Set
        End Property

        ''' <summary>
        ''' Always stores UTC: a Utc value is kept as is, anything else goes through
        ''' ToUniversalTime, which treats Unspecified like Local. Example: Local 10:00 on a machine
        ''' at UTC+1 is stored as 09:00 Utc. Von and Bis get no such conversion and keep whatever
        ''' Kind they are given.
        ''' </summary>
        Public Property EditDate() As Date
            Get
                Return _EditDate
            End Get
            Set(ByVal value As Date)
                If value.Kind = DateTimeKind.Utc Then
                    _EditDate = value
                Else
                    _EditDate = value.ToUniversalTime
                End If
            End Set
        End Property

        Public Property Von() As Date
            Get
                Return _From
            End Get
            Set(ByVal value As Date)
                _From = value
            End Set
        End Property

        Public Property Bis() As Date
            Get
                Return _UpTo
            End Get
            Set(ByVal value As Date)
                _UpTo = value
            End Set
        End Property

        Public Property UmsBrutto() As Decimal
            Get
                Return _TurnOverB
            End Get
            Set(ByVal value As Decimal)
                _TurnOverB = value
            End Set
        End Property

        Public Property UmsNetto() As Decimal
            Get
                Return _TurnOverN
            End Get
            Set(ByVal value As Decimal)
                _TurnOverN = value
            End Set
        End Property

        Public Property BetrGes() As Decimal
            Get
                Return _AmountTot
            End Get
            Set(ByVal value As Decimal)
                _AmountTot = value
            End Set
        End Property

        Public Property BetrFrei() As Decimal
            Get
                Return _AmountFree
            End Get
            Set(ByVal value As Decimal)
                _AmountFree = value
            End Set
        End Property

        Public Property BetrSV() As Decimal
            Get
                Return _AmountSocCare
            End Get
            Set(ByVal value As Decimal)
                _AmountSocCare = value
            End Set
        End Property

        Public Property ProzentLohn() As Decimal
            Get
                Return _PercFee
            End Get
            Set(ByVal value As Decimal)
                _PercFee = value
            End Set
        End Property

        Public Property ProvisionZhlg() As Boolean
            Get
                Return _PercGross
            End Get
            Set(ByVal value As Boolean)
                _PercGross = value
            End Set
        End Property

        Public Property IsStorno() As Boolean
            Get
                Return _IsStorno
            End Get
            Set(ByVal value As Boolean)
                _IsStorno = value
            End Set
        End Property

        Public Property IsEntwurf() As Boolean
            Get
                Return _IsDraft
            End Get
            Set(ByVal value As Boolean)
                _IsDraft = value
            End Set
        End Property

        Public Property DataUser() As Integer
            Get
                Return _DataUser
            End Get
            Set(ByVal value As Integer)
                _DataUser = value
            End Set
        End Property

        Public Property DataComp() As String
            Get
                Return _DataComp
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string before Trim,
                ' so " AB " is stored as "AB" and Nothing as an empty string; DataProg below
                ' stores its value unchanged and can hold Nothing.
                _DataComp = (String.Empty & value).Trim
            End Set
        End Property

        Public Property DataProg() As String
            Get
                Return _DataProg
            End Get
            Set(ByVal value As String)
                _DataProg = value
            End Set
        End Property

        Public ReadOnly Property DataTime() As Date
            Get
                Return _DataTime
            End Get
        End Property

        ''' <summary>
        ''' Returns the same list instance every time, so changes made through it alter this
        ''' record's own children directly.
        ''' </summary>
        Public ReadOnly Property BLAdetails As List(Of QuavitoBlaDetails)
            Get
                Return _ListDets
            End Get
        End Property

        Public ReadOnly Property BLAtage As List(Of QuavitoBlaTage)
            Get
                Return _ListTage
            End Get
        End Property
    End Class

End Namespace
