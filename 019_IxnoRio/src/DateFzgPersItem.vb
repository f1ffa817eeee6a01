''' <summary>
''' Holds one dated entry, with an Ablauf date and the two warning dates WarnGelb and WarnRot,
''' linked to a PersID and/or FzgID and filled from a data row by column name. FromDataRow copies
''' matching columns straight into the fields, while the string setters trim their input. IsPersData
''' and IsBirthDay classify the entry from PersID and TermIDX, and DatesList relies on IsBirthDay to
''' find a person's birthday entry.
''' </summary>
<Serializable()>
Friend Class DateFzgPersItem
    Private _ID As Integer = 0
    Private _PersID As Integer = 0
    Private _FzgID As Integer = 0
    Private _ZielBez As String = String.Empty
    Private _TermBez As String = String.Empty
    ''' <summary>
    ''' Has no initializer, so it starts at 0; the value -1 together with a positive PersID is what
    ''' IsBirthDay treats as a birthday.
    ''' </summary>
    Private _TermIDX As Integer
    ''' <summary>
    ''' The three dates stay DateTime.MinValue until FromDataRow or a setter fills them.
    ''' </summary>
    Private _Ablauf As DateTime
    Private _WarnGelb As DateTime
    Private _WarnRot As DateTime
    Private _IsToEdit As Boolean = False
    Friend Property ID As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
        End Set
    End Property
    Friend Property PersID As Integer
        Get
            Return _PersID
        End Get
        Set(ByVal value As Integer)
            _PersID = value
        End Set
    End Property
    Friend Property FzgID As Integer
        Get
            Return _FzgID
        End Get
        Set(ByVal value As Integer)
            _FzgID = value
        End Set
    End Property
    Friend Property ZielBez As String
        Get
            Return _ZielBez
        End Get
        Set(ByVal value As String)
            ' Prefixing String.Empty turns a Nothing value into an empty string before Trim, so
            ' this setter never stores Nothing; " Ost " becomes "Ost".
            _ZielBez = (String.Empty + value).Trim
        End Set
    End Property
    Friend Property TerminBez As String
        Get
            Return _TermBez
        End Get
        Set(ByVal value As String)
            _TermBez = (String.Empty + value).Trim
        End Set
    End Property
    Friend Property TerminIDX As Integer
        Get
            Return _TermIDX
        End Get
        Set(ByVal value As Integer)
            _TermIDX = value
        End Set
    End Property
    Friend Property Ablauf As DateTime
        Get
            Return _Ablauf
        End Get
        Set(ByVal value As DateTime)
            _Ablauf = value
        End Set
    End Property
    Friend Property WarnGelb As DateTime
        Get
            Return _WarnGelb
        End Get
        Set(ByVal value As DateTime)
            _WarnGelb = value
        End Set
    End Property
    Friend Property WarnRot As DateTime
        Get
            Return _WarnRot
        End Get
        Set(ByVal value As DateTime)
            _WarnRot = value
        End Set
    End Property
    Friend Property IsToEdit As Boolean
        Get
            Return _IsToEdit
        End Get
        Set(ByVal value As Boolean)
            _IsToEdit = value
        End Set
    End Property
    ''' <summary>
    ''' Walks the row's fields from index 1 to FieldCount and copies each one whose lowercased name
    ''' matches a known column. Other columns are ignored, and absent columns leave the current
    ''' values. The row's "Bez" column fills TerminBez and "ToEdit" fills IsToEdit. Returns False if
    ''' any read throws, with fields read before the failure already overwritten.
    ''' </summary>
    Friend Function FromDataRow(ByVal Row As ObleZa.Common.Server.Data.KsDataRow) As Boolean
        Try
            FromDataRow = True
            With Row
                For Idx As Integer = 1 To .FieldCount
                    With .Field(Idx)
                        Select Case .Name.ToLower
                            Case "ID".ToLower
                                _ID = .GetInt32
                            Case "PersID".ToLower
                                _PersID = .GetInt32
                            Case "FzgID".ToLower
                                _FzgID = .GetInt32
                            Case "ZielBez".ToLower
                                ' Assigned directly, so unlike the ZielBez setter this value is
                                ' not trimmed.
                                _ZielBez = .GetString
                            Case "TermIDX".ToLower
                                _TermIDX = .GetInt32
                            Case "Bez".ToLower
                                _TermBez = .GetString
                            Case "Ablauf".ToLower
                                _Ablauf = .GetDateTime
                            Case "WarnGelb".ToLower
                                _WarnGelb = .GetDateTime
                            Case "WarnRot".ToLower
                                _WarnRot = .GetDateTime
                            Case "ToEdit".ToLower
                                _IsToEdit = .GetBoolean
                            Case Else
                        End Select
                    End With
                Next
            End With
        Catch ex As Exception
            FromDataRow = False
        End Try
    End Function
    Friend Function IsPersData() As Boolean
        ' Any positive PersID counts; 0 or a negative ID gives False whatever FzgID holds.
        Return _PersID > 0
    End Function
    Friend Function IsBirthDay() As Boolean
        ' Both conditions must hold: PersID 7 with TermIDX -1 gives True, while PersID 0 with
        ' TermIDX -1 or PersID 7 with TermIDX 3 gives False.
        Return _PersID > 0 And _TermIDX = -1
    End Function
End Class
