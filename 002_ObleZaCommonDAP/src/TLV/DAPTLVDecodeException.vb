' Exception raised when TLV text cannot be decoded; the constructors pass a message, an optional
' function name and an inner exception on to DAPBaseException.
Imports System.Runtime.Serialization

Namespace TLV
	<Serializable()> _
	Public Class DAPTLVDecodeException
		Inherits DAPBaseException

#Region "   Member-Definitions"
		Private Const BASEMSG As String = "Exception decoding TLV-data"
#End Region

#Region "---[Constructor]-----------------------------------"

		Public Sub New()
			MyBase.New(BASEMSG)
		End Sub

		Public Sub New(ByVal Message As String)
			MyBase.New(Message)
		End Sub

		Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
			MyBase.New(Message, InnerException)
		End Sub

		Public Sub New(ByVal Message As String, ByVal [Function] As String)
			MyBase.New(Message, [Function])
		End Sub

		Public Sub New(ByVal Message As String, ByVal [Function] As String, ByVal InnerException As Exception)
			MyBase.New(Message, [Function], InnerException)
		End Sub

		''' <summary>
		''' Needed so the serializable exception can be rebuilt when it is deserialized.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub

#End Region

#Region "---[ToString]-------------------------------------"

		''' <summary>
		''' Formats as Function: "name" --&gt; message. When the function name is blank, it uses the
		''' fixed base message instead and appends the base class ToString in parentheses.
		''' </summary>
		Public Overrides Function ToString() As String
			Dim Result As String = "Function: """ & Me.[Function] & """ --> " & MyBase.Message

			If Me.[Function].Trim.Length = 0 Then
				Result = "Function: unknown --> " & BASEMSG & "(" & MyBase.ToString() & ")"
			End If

			Return Result
		End Function

#End Region
	End Class
End Namespace
