''' <summary>
''' Keeps a fixed set of decimal values together with an ID of 0 and a validity range held in Von
''' and Bis. Each value comes only from a field initializer and is exposed through a read-only
''' property. No setter or constructor changes them, so every instance returns identical values.
''' StdLohnMax, StdLohnMin and Mehrverpflg read the fields _StdLhnMax, _StdLhnMin and _MVA, whose
''' names differ from the property names, so a rename must touch both.
''' </summary>
Friend Class QuavitoBlaBaseData
  'holds data subject to recalculation periodically (e.g. tax rates)
  'Version 0.1

  Private _ID As Integer = 0

  Private _Von As New Date(2010, 1, 1)
  Private _Bis As New Date(2100, 1, 1)

  Private _ZulNacht As Decimal = 25
  Private _ZulNachtErh As Decimal = 40
  Private _ZulSonntag As Decimal = 50
  Private _ZulFeiertag As Decimal = 125
  Private _ZulWeihn1Mai As Decimal = 150

  Private _StdLhnMax As Decimal = 50
  Private _StdLhnMin As Decimal = 8.5

  Private _MVA As Decimal = 12

  'fields
  Friend ReadOnly Property ID As Integer
    Get
      Return Me._ID
    End Get
  End Property 'ID

  Friend ReadOnly Property Von As Date
    Get
      Return Me._Von
    End Get
  End Property 'Von

  Friend ReadOnly Property Bis As Date
    Get
      Return Me._Bis
    End Get
  End Property 'Bis

  Friend ReadOnly Property ZulNacht As Decimal
    Get
      Return Me._ZulNacht
    End Get
  End Property 'ZulNacht

  Friend ReadOnly Property ZulNachtErh As Decimal
    Get
      Return Me._ZulNachtErh
    End Get
  End Property 'ZulNachtErh

  Friend ReadOnly Property ZulSonntag As Decimal
    Get
      Return Me._ZulSonntag
    End Get
  End Property 'ZulSonntag

  Friend ReadOnly Property ZulFeiertag As Decimal
    Get
      Return Me._ZulFeiertag
    End Get
  End Property 'ZulFeiertag

  Friend ReadOnly Property ZulWeihn1Mai As Decimal
    Get
      Return Me._ZulWeihn1Mai
    End Get
  End Property 'ZulWeihn1Mai

  Friend ReadOnly Property StdLohnMax As Decimal
    Get
      Return Me._StdLhnMax
    End Get
  End Property 'StdLohnMax

  Friend ReadOnly Property StdLohnMin As Decimal
    Get
      Return Me._StdLhnMin
    End Get
  End Property 'StdLohnMin

  Friend ReadOnly Property Mehrverpflg As Decimal
    Get
      Return Me._MVA
    End Get
  End Property 'Mehrverpflg

End Class 'QuavitoBlaBaseData
