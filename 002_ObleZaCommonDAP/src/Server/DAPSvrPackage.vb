Option Compare Binary
Option Explicit On
Option Strict On

Imports System.Text
Imports System.Security.Cryptography

Imports ObleZa.Common.DAP.TLV
Imports ObleZa.Common.DAP.GeneralExceptions

Namespace Server
Public Class DAPSvrPackage
    ''' <summary>
    ''' Use this before further parsing of TLVs
    ''' </summary>
    Private Const StartTokken As String = "[KSDAPS]"
    ''' <summary>
    ''' Use this seperate the last TLVs from the final tokken
    ''' </summary>
    Private Const EndTokken As String = "[/KSDAPS]"

    Private mclsServer As DAPSvrData
    Private mclsSvrResp As DAPSvrResponse
    Private mclsSysResp As DAPSvrSysResponse
    Private mclsSysData As DAPSvrSysRequestedData

    Public Sub New()
        mclsServer = New DAPSvrData
        mclsSvrResp = New DAPSvrResponse
        mclsSysResp = New DAPSvrSysResponse
        mclsSysData = New DAPSvrSysRequestedData
    End Sub

    Public Function ToByteArray() As Byte()
        ' Get the bytes of the string
        Return New ASCIIEncoding().GetBytes(Me.ToAsciiString())
    End Function

    Public Function ToAsciiString() As String
        ' Start building the packagestring
        Dim tmpstr As String = StartTokken
        ' Don't build a TLV via colletion to make the hashing more efficent...
        Dim allTLVstr As String = mclsServer.ToTLV & mclsSvrResp.ToTLV & mclsSysResp.ToTLV & mclsSysData.ToTLV()
        ' We need a Byte()-const for the hashing
        Dim Data() As Byte = New ASCIIEncoding().GetBytes(allTLVstr)
        ' Calculate a hash of the packagestring
        Dim hash As Byte()
        Using md5obj As New MD5CryptoServiceProvider()
            hash = md5obj.ComputeHash(Data)
        End Using
        ' Convert the hash to a string, take care of the startingzeros
        Dim strHash As String = "$"
        Dim intpos As Integer
        For intpos = 0 To hash.GetUpperBound(0)
            strHash = strHash & Hex(hash(intpos)).PadLeft(2, "0".ToCharArray()(0))
        Next
        ' Add the TLV to the packagestring
        tmpstr = StartTokken & vbCrLf & strHash & vbCrLf & allTLVstr & vbCrLf & EndTokken
        ' Return the packagestring
        Return tmpstr
    End Function

    Public Function FromByteArray(ByRef Data() As Byte) As Boolean
        Return Me.FromAsciiString(New ASCIIEncoding().GetString(Data))
    End Function

    Public Function FromAsciiString(ByVal Data As String) As Boolean
        ' Read the TLV and the hash of the packagestring
        Dim strHash As String = ""
        Dim allTLVstr As String = ""
        ' Divide the Packagestring in subitems
        Data = Data.Replace(vbCr, "")
        Dim tmparrPackagesub() As String = Split(Data, vbLf)
        ' Control the count of subitems...
        If (tmparrPackagesub.GetUpperBound(0) < 3) Then
            Throw New DAPPackageStructureException("Less than 3 lines!", "DAPSvrPackage.FromAsciiString")
        End If
        ' Control the first subitem = startokken
        If (tmparrPackagesub(0) <> StartTokken) Then
            Throw New DAPPackageStructureException("Wrong starttokken found. Founded tokken: """ & tmparrPackagesub(0) & """", "DAPSvrPackage.FromAsciiString")
        End If
        ' Control the last subitem = endokken
        If (tmparrPackagesub(tmparrPackagesub.GetUpperBound(0)) <> EndTokken) Then
            Throw New DAPPackageStructureException("Wrong endtokken found. Founded tokken: """ & tmparrPackagesub(tmparrPackagesub.GetUpperBound(0)) & """", "DAPSvrPackage.FromAsciiString")
        End If
        ' Get the hascode
        strHash = tmparrPackagesub(1)
        ' Build the TLV-subitem
        Dim tmpPos As Integer
        For tmpPos = 2 To tmparrPackagesub.GetUpperBound(0) - 1
            allTLVstr = allTLVstr & tmparrPackagesub(tmpPos)
        Next
        ' First of all control the hash
        Dim checkHash As String = Me.GetHashCodeOfData(New ASCIIEncoding().GetBytes(allTLVstr))
        If (checkHash <> strHash) Then
            Throw New DAPPackageStructureException("Hashcodes doesn't match! Hashcode found: """ & strHash & """, hashcode calculated: """ & checkHash & """", "DAPSvrPackage.FromAsciiString")
        End If

        ' Eval the sub TLVs
        Dim tmpStartpos As Integer = 0
        Dim tmpendpos As Integer = 0
        Dim booSuccess As Boolean
        Dim intOwnStartEnd As Integer = 0

        ' Read the first/next TLV
        Dim tmpTlv As New DAPTlvInfo
        While (tmpendpos >= 0)
            tmpTlv.GetInfos(allTLVstr.Substring(tmpStartpos, &H12))

            ' Decide how to proceed
            Select Case tmpTlv.TAGdec

                Case &H2000
                    ' Server data-section
                    Me.mclsServer.FromTLV(TLV_Factory.GetDATAofStream(allTLVstr, tmpStartpos, tmpendpos, booSuccess))
                    If (Not booSuccess) Then
                        Throw New DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value decoding the ""Server data - section"". (TAG: " & tmpTlv.TAGhex & ")", "DAPSvrPackage.FromAsciiString")
                    End If

                Case &H2100
                    ' Server response data-section
                    Me.mclsSvrResp.FromTLV(TLV_Factory.GetDATAofStream(allTLVstr, tmpStartpos, tmpendpos, booSuccess))
                    If (Not booSuccess) Then
                        Throw New DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value decoding the ""Server-response - section"". (TAG: " & tmpTlv.TAGhex & ")", "DAPSvrPackage.FromAsciiString")
                    End If

                Case &H2200
                    ' Server system response data-section
                    Me.mclsSysResp.FromTLV(TLV_Factory.GetDATAofStream(allTLVstr, tmpStartpos, tmpendpos, booSuccess))
                    If (Not booSuccess) Then
                        Throw New DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value decoding the ""Server-System-response - section"". (TAG: " & tmpTlv.TAGhex & ")", "DAPSvrPackage.FromAsciiString")
                    End If

                Case &H2300
                    ' Server system data-section
                    Me.mclsSysData.FromTLV(TLV_Factory.GetDATAofStream(allTLVstr, tmpStartpos, tmpendpos, booSuccess))
                    If (Not booSuccess) Then
                        Throw New DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value decoding the ""Server-systemdata - section"". (TAG: " & tmpTlv.TAGhex & ")", "DAPSvrPackage.FromAsciiString")
                    End If

                Case Else
                    Throw New DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" & tmpTlv.TAGhex, "DAPSvrPackage.DecodeData")
            End Select

            If booSuccess Then
                tmpStartpos = tmpendpos
            Else
                Throw New DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value. (TAG: " & tmpTlv.TAGhex & ")", "DAPSvrPackage.DecodeData")
            End If
        End While

        Return True
    End Function

    Public ReadOnly Property Server() As DAPSvrData
        Get
            Return Me.mclsServer
        End Get
    End Property

    Public ReadOnly Property ServerResponse() As DAPSvrResponse
        Get
            Return Me.mclsSvrResp
        End Get
    End Property

    Public ReadOnly Property SystemResponse() As DAPSvrSysResponse
        Get
            Return Me.mclsSysResp
        End Get
    End Property

    Public ReadOnly Property SystemRequestedData() As DAPSvrSysRequestedData
        Get
            Return Me.mclsSysData
        End Get
    End Property

    Private Function GetHashCodeOfData(ByRef Data() As Byte) As String
        ' Calculate a hash of the packagestring
        Dim hash As Byte()
        Using md5obj As New MD5CryptoServiceProvider()
            hash = md5obj.ComputeHash(Data)
        End Using
        ' Convert the hash to a string, take care of the startingzeros
        Dim strHash As String = "$"
        Dim intpos As Integer
        For intpos = 0 To hash.GetUpperBound(0)
            strHash = strHash & Hex(hash(intpos)).PadLeft(2, "0".ToCharArray()(0))
        Next
        Return strHash
    End Function

End Class
End Namespace
