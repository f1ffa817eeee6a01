''' <summary>
''' Incapsulates the data fields of a TmxCmdLifeSign
''' </summary>
''' <remarks></remarks>
<System.Serializable()> _
Public Class TmxCmdLifeSign
   Inherits TmxTexCmdBase

   Private _EventTime As TmxDate

   Public Property EventTime() As TmxDate
      Get
         Return _EventTime
      End Get
      Set(ByVal value As TmxDate)
         _EventTime = value
      End Set
   End Property


   ''' <summary>
   ''' The result depends only on whether EventTime is valid; an invalid EventTime returns False
   ''' without adding a message, and only an exception writes to Result.
   ''' </summary>
   Protected Overrides Function prctChkData(ByRef Result As String) As Boolean
      Try
         Return _EventTime.IsValid
      Catch ex As Exception
         Result &= "LifeSign - Checkdata  -> ERROR: " & ex.Message & vbCrLf
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Takes a fresh EventTime, lets the analyst split Data and copies SequenceID and EventTime. The
   ''' validation result becomes the return value, and its messages follow the analyst's notes in
   ''' Infos.
   ''' </summary>
   Protected Overrides Function prctFromDataString(ByVal Data As String, ByRef Infos As String) As Boolean
      Dim oAnalyst As tmxTexDataAnalyst
      Dim myMsg As String

      Try
         prctFromDataString = True
         ' A new TmxDate replaces the previous value, so an earlier event time cannot survive a
         ' record that has none.
         _EventTime = New TmxDate

         myMsg = String.Empty
         Infos = String.Empty
         oAnalyst = New tmxTexDataAnalyst
         If Not oAnalyst.AnalizeData(Data, Infos) Then Return False
         With oAnalyst
            _SequenceID.SetData(.itmSequenceID)
            _EventTime.SetData(.itmEventTime)
         End With

         prctFromDataString = ChkData(myMsg)
         If Not String.IsNullOrEmpty(myMsg) Then
            Infos &= myMsg
         End If
      Catch ex As Exception
         Return False
      End Try
   End Function


   ''' <summary>
   ''' Emits SequenceID and EventTime as lines, or inside a LifeSign element of a TmxTEXxml document
   ''' when AsXml is set. Failed validation or an exception yields an empty string and IsOk False.
   ''' </summary>
   Protected Overrides Function prctToDataString(ByVal AsXml As Boolean, ByRef IsOk As Boolean) As String
      Dim xs As String
      Dim s As String

      Try

         IsOk = ChkData()
         If Not IsOk Then
            Return String.Empty
         End If
         xs = String.Empty
         s = String.Empty

         TmxTexDataFields.MakeLine(s, _SequenceID, "SequenceID", AsXml)
         TmxTexDataFields.MakeLine(s, _EventTime, "EventTime", AsXml)


         ' Strips leading and trailing CR/LF so the text ends on the last value.
         s = s.Trim(vbCrLf.ToCharArray)
         If AsXml Then
            xs = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>" & vbCrLf & _
                 "<TmxTEXxml vers=""1.0"">" & vbCrLf
            xs &= TmxTexDataFields.MakeXmlO("LifeSign") & vbCrLf
            xs &= s
            xs &= vbCrLf & TmxTexDataFields.MakeXmlC("LifeSign")
            xs &= vbCrLf & "</TmxTEXxml>"
         Else
            xs = s
         End If
         prctToDataString = xs.Trim(vbCrLf.ToCharArray)
      Catch ex As Exception
         prctToDataString = String.Empty
         IsOk = False
      End Try

   End Function

End Class
