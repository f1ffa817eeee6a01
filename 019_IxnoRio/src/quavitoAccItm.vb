''' <summary>
''' Holds a text, two amounts that exclude each other, a balance, a MwSt value and an account.
''' GetHash builds a fingerprint of these fields, and IsDifferent compares it with a snapshot stored
''' through HashData to detect edits.
''' </summary>
<Serializable()> Friend Class quavitoAccItm

  Private _thrdObj As New Object
  Private _Text As String = String.Empty
  Private _Eing As Decimal
  Private _Ausg As Decimal
  Private _Best As Decimal
  Private _Mwst As Decimal = -1
  Private _Kto As String = String.Empty
  Private _HshData As String = String.Empty
  Public NoEdit As Boolean = False
  Public Storno As Boolean = False
  Public Sub New()
    'nothing
  End Sub
  ''' <summary>
  ''' Ausgang is assigned after Eingang, so if both are positive, Ausgang wins and Eingang ends at
  ''' 0.
  ''' </summary>
  Public Sub New(ByVal Txt As String, ByVal Eing As Decimal, ByVal Ausg As Decimal, ByVal Best As Decimal, ByVal Ust As Decimal, ByVal Kto As String)
    Me.Eingang = Eing
    Me.Ausgang = Ausg
    Me.Bestand = Best
    Me.Text = Txt
    Me.MwSt = Ust
    Me.Konto = Kto
  End Sub
  Public Property Text() As String
    Get
      Return _Text
    End Get
    Set(ByVal value As String)
      _Text = (String.Empty & value).Trim
    End Set
  End Property
  Public Property Eingang() As Decimal
    Get
      Return _Eing
    End Get
    Set(ByVal value As Decimal)
      ' Only positive values are taken, and each one zeroes Ausgang. For example, Eingang = 10
      ' followed by Ausgang = 4 leaves 0 and 4; zero or negative input is ignored.
      If value > 0 Then
        _Ausg = 0
        _Eing = value
      End If
    End Set
  End Property
  Public Property Ausgang() As Decimal
    Get
      Return _Ausg
    End Get
    Set(ByVal value As Decimal)
      If value > 0 Then
        _Eing = 0
        _Ausg = value
      End If
    End Set
  End Property
  Public Property Bestand() As Decimal
    Get
      Return _Best
    End Get
    Set(ByVal value As Decimal)
      _Best = value
    End Set
  End Property
  Public Property MwSt() As Decimal
    Get
      Return _Mwst
    End Get
    Set(ByVal value As Decimal)
      ' Non-positive values are ignored, so the initial -1 stays until a positive value is set.
      If value > 0 Then _Mwst = value
    End Set
  End Property
  Public Property Konto() As String
    Get
      Return _Kto
    End Get
    Set(ByVal value As String)
      _Kto = (String.Empty & value).Trim
    End Set
  End Property
  Public WriteOnly Property HashData() As String
    Set(ByVal value As String)
      _HshData = (String.Empty & value).Trim
    End Set
  End Property
  Public Function GetHash() As String
    ' Bestand, NoEdit and Storno are not part of the hash. Decimal ToString follows the current
    ' culture.
    Return (_Text & _Eing.ToString & _Ausg.ToString & _Mwst.ToString & _Kto).Trim
  End Function
  Public Function IsDifferent() As Boolean
    ' HashData starts empty while GetHash never returns empty, so a new item counts as different
    ' until HashData is set from GetHash.
    Return Not _HshData.Equals(Me.GetHash)
  End Function
  Public Function MyClone() As quavitoAccItm
    SyncLock _thrdObj
      Try
        Dim kopie As quavitoAccItm = DirectCast(Me.MemberwiseClone, quavitoAccItm)
        ' The clone gets its own lock object, so locking one copy does not block the other.
        kopie._thrdObj = New Object
        Return kopie
      Catch ex As Exception
        Return Nothing
      End Try
    End SyncLock
  End Function
End Class
