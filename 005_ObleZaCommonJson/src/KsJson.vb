' Declares two contracts: IKsJsnConvert for JSON nodes that read and write text or streams and
' carry Intent and Level layout state, and IKsJsnItem for objects exchanged with such nodes or
' with JSON text.
Imports System.IO

Public Interface IKsJsnConvert
#Region " ** Methods "
    ' Convert data from Json
    Function FromJson(ByVal JsnTxt As String) As Boolean
    Function FromJson(ByVal Stream As Stream) As Boolean

    ' Convert data to Json
    Function ToJson(ByRef JsnTxt As String, ByVal WithFormat As Boolean) As Boolean
    Function ToJson(ByVal Stream As Stream) As Boolean
#End Region '
#Region " ** Properties "
    ' Json code
    Property Intent() As Integer

    ' Level of the obj
    Property Level() As Integer
#End Region '
End Interface

Public Interface IKsJsnItem
#Region " ** Methods "
    Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean
    Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean

    Function FromJsonText(ByVal JsnText As String) As Boolean
    ''' <summary>
    ''' The TypeConvert and MakeObjOfType helpers pass WithFormat False here to get compact text.
    ''' </summary>
    Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean
#End Region '
End Interface
