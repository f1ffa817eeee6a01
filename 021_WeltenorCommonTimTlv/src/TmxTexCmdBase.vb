''' <summary>
''' Base for command objects that carry a TmxNumeric sequence number. The public ToDataString,
''' FromDataString and ChkData methods forward to the protected prct-prefixed overrides that each
''' subclass supplies. ChkData first requires a valid sequence number from 0 to Integer.MaxValue and
''' only then runs the subclass check.
''' </summary>
Public MustInherit Class TmxTexCmdBase
  Protected _SequenceID As TmxNumeric

  Protected MustOverride Function prctToDataString(AsXml As Boolean, ByRef IsOk As Boolean) As String
  Protected MustOverride Function prctFromDataString(Data As String, ByRef Infos As String) As Boolean
  Protected MustOverride Function prctChkData(ByRef Result As String) As Boolean

#Region "PUBLIC INTERFACE"

  Public Function ToDataString(AsXml As Boolean) As String
    Return Me.prctToDataString(AsXml, False)
  End Function

  Public Function ToDataString(AsXml As Boolean, ByRef IsOk As Boolean) As String
    Return Me.prctToDataString(AsXml, IsOk)
  End Function

  Public Function FromDataString(Data As String) As Boolean
    Return Me.prctFromDataString(Data, "")
  End Function

  Public Function FromDataString(Data As String, ByRef Infos As String) As Boolean
    Return Me.prctFromDataString(Data, Infos)
  End Function

  Public Function ChkData() As Boolean
    Return Me.ChkData("")
  End Function

  Public Function ChkData(ByRef Result As String) As Boolean
    Dim retVal As Boolean
    Try
      retVal = True
      If (Not Me._SequenceID.IsValid) Then
        Result = "COMMANDBASE: SequenceID not valid. Sequencenumber is mandatory!"
        Return False
      End If

      ' Both bounds are inclusive: 2147483647 passes, while -1 or 2147483648 fails.
      If (Me._SequenceID.Int64Val < 0) Or (Me._SequenceID.Int64Val > Integer.MaxValue) Then
        Result = "COMMANDBASE: SequenceID out of range. Sequencenumber must greater than '20120101000000!"
        Return False
      End If

      retVal = Me.prctChkData(Result)
    Catch ex As Exception
    End Try
    Return retVal
  End Function

  ''' <summary>
  ''' TmxNumeric is a structure, so the getter returns a copy. Changes made to that copy reach
  ''' _SequenceID only when it is assigned back through the setter.
  ''' </summary>
  Public Property SequenceID() As TmxNumeric
    Get
      Return Me._SequenceID
    End Get
    Set(ByVal value As TmxNumeric)
      Me._SequenceID = value
    End Set
  End Property
#End Region

End Class
