' Extends ApplicationException with the name of the function that raised it. That name is carried
' through serialization under the key "mStrFunction" and placed in front of ToString output when
' it is not blank.
Imports System.Runtime.Serialization

<Serializable()> _
Public Class DAPBaseException
   Inherits ApplicationException


#Region "Constructors"
   Public Sub New()
      MyBase.New()
   End Sub

   Public Sub New(ByVal Message As String)
      MyBase.New(Message)
   End Sub

   Public Sub New(ByVal Message As String, ByVal [Function] As String)
      MyBase.New(Message)
      Me.mStrFunction = [Function]
   End Sub

   Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
      MyBase.New(Message, InnerException)
   End Sub

   Public Sub New(ByVal Message As String, ByVal [Function] As String, ByVal InnerException As Exception)
      MyBase.New(Message, InnerException)
      Me.mStrFunction = [Function]
   End Sub

   ''' <summary>
   ''' Reads the name back under the same key that GetObjectData writes, so the two must stay in
   ''' step.
   ''' </summary>
   Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
      Me.mStrFunction = info.GetString("mStrFunction")
   End Sub
#End Region

#Region "Privat fields"
   Private mStrFunction As String = ""
#End Region

#Region "Overrides"

   Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.GetObjectData(info, context)
      info.AddValue("mStrFunction", Me.mStrFunction)
   End Sub

#Region "New to string!"

   ''' <summary>
   ''' With the function "X", the result is: Function: "X" --&gt; followed by the base text. A blank
   ''' or whitespace-only name returns the base text unchanged.
   ''' </summary>
   Public Overrides Function ToString() As String
      If Me.mStrFunction.Trim.Length = 0 Then
         Return MyBase.ToString()
      Else
         Return ("Function: """ & Me.mStrFunction & _
                 """ --> " & MyBase.ToString())
      End If
   End Function

#End Region

#End Region

#Region "Public Properties"

   Public ReadOnly Property [Function]() As String
      Get
         ' Concatenating with "" returns an empty string when the field is Nothing.
         Return ("" & Me.mStrFunction)
      End Get
   End Property

#End Region
End Class
