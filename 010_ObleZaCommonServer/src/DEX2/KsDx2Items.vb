' Defines two DEX/2 data items that write themselves into a line-based text frame and read such a
' frame back, both by overriding GetDataToSend and SetReceivedData of KsDx2DataTransmissionBase. A
' frame starts with "$$Dx2Start$$", carries "Name:value" lines and ends with "§§Dx2End§§", and
' user IDs travel as Base64 of their UTF-16 bytes. KsDx2TaskStates asks for task states by task
' ID, user ID and an all-tasks flag. KsDx2UserCheck sends a user ID with content that is encrypted
' and tagged with a hash when a cryption object is set. On receipt it decrypts that content,
' checks the hash and puts the clear text back into CheckContent.
Imports System.IO

Namespace DEX2

    ''' <summary>
    ''' Must be used to get states from Task(s) on KS-SERVER
    ''' </summary>
    Public Class KsDx2TaskStates
        Inherits KsDx2DataTransmissionBase

        ''' <summary>
        ''' Line prefix for the all-tasks flag; this line is written on every send, whatever the
        ''' other fields hold.
        ''' </summary>
        Private Const cAllTasks As String = "AllTsksOfUsr:"



        ''' <summary>
        ''' The used task-ID
        ''' </summary>
        Private _TaskID As String

        ''' <summary>
        ''' Used user-ID to get task states
        ''' </summary>
        Private _UserID As String

        ''' <summary>
        ''' Used to get all task states of a user as a string
        ''' </summary>
        Private _AllTasks As String

        ''' <summary>
        ''' The flag starts as "0", so AllTasksOfUser reads False until it is set.
        ''' </summary>
        Public Sub New()
            MyBase.New("Dx2TaskStates")
            _TaskID = String.Empty
            _UserID = String.Empty
            _AllTasks = "0"
        End Sub

        ''' <summary>
        ''' Creates an object witth a given TaskID
        ''' </summary>
        ''' <param name="xTskt">A task ID</param>
        Public Sub New(ByVal xTskt As String)
            ' Uses the same defaults as the parameterless constructor, then stores the task ID
            ' through the TaskID setter, which trims it and turns Nothing into an empty string.
            MyBase.New("Dx2TaskStates")
            _TaskID = String.Empty
            _UserID = String.Empty
            _AllTasks = "0"
            'The simpliest way to initialize this object:
            TaskID = xTskt
        End Sub

        ''' <summary>
        ''' Builds the request frame into Data. With TaskID "T1", UserID "ab" and the flag off, the
        ''' body lines are the Dx2Type line, "TaskID:T1", "UserID:YQBiAA==" and "AllTsksOfUsr:0". On
        ''' an exception Data is set empty and False is returned.
        ''' </summary>
        Protected Overrides Function GetDataToSend(ByRef Data As String) As Boolean
            Try
                Dim Tmp As New Text.StringBuilder
                With Tmp
                    .AppendLine("$$Dx2Start$$")
                    .AppendLine("Dx2Type:" & Dx2Datatype)
                    ' Empty task or user IDs are left out rather than sent as empty values, so the
                    ' receiving object keeps its own values for them.
                    If Not String.IsNullOrEmpty(TaskID) Then
                        .AppendLine("TaskID:" & TaskID)
                    End If
                    If Not String.IsNullOrEmpty(UserID) Then
                        .AppendLine("UserID:" & Convert.ToBase64String((New Text.UnicodeEncoding).GetBytes(UserID)))
                    End If
                    .AppendLine(cAllTasks & _AllTasks)
                    .AppendLine("§§Dx2End§§")
                End With
                Data = Tmp.ToString
                Tmp = Nothing
                Return (True)
            Catch ex As Exception
                Data = String.Empty
                Return (False)
            End Try
        End Function

        ''' <summary>
        ''' Reads Data line by line until ReadLine returns Nothing and takes values by prefix. Empty
        ''' lines, frame markers, the Dx2Type line and unknown lines are skipped. A malformed Base64
        ''' user ID throws, sets FormatErr and returns False, and fields parsed from earlier lines
        ''' stay in place.
        ''' </summary>
        Protected Overrides Function SetReceivedData(ByRef Data As String) As Boolean
            Try
                Dim Tmp As New StringReader(Data)
                Dim Nw As String = Nothing

                Do
                    Nw = Tmp.ReadLine

                    If Not String.IsNullOrEmpty(Nw) Then
                        Select Case True
                            Case Nw.StartsWith("TaskID:")
                                ' Received values go straight into the fields, so unlike the
                                ' property setters they are not trimmed.
                                _TaskID = Nw.Substring("TaskID:".Length)
                            Case Nw.StartsWith("UserID:")
                                _UserID = (New Text.UnicodeEncoding).GetString(Convert.FromBase64String( _
                                                                Nw.Substring("UserID:".Length)))
                            Case Nw.StartsWith(cAllTasks)
                                ' Any text is kept here, but AllTasksOfUser reads True only for
                                ' exactly "1".
                                _AllTasks = Nw.Substring(cAllTasks.Length)
                        End Select
                    End If
                Loop Until Nw Is Nothing

                ' Marks the item complete even if none of the expected lines appeared.
                IsComplete = True '2 be sure
                Return (True)
            Catch mEx As Exception
                FormatErr = True
                Return (False)
            End Try
        End Function


        Public Property TaskID() As String
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into "" so Trim cannot fail; "  T1
                ' " is stored as "T1".
                _TaskID = (String.Empty & value).Trim
            End Set
            Get
                Return (_TaskID)
            End Get
        End Property

        Public Property UserID() As String
            Set(ByVal value As String)
                _UserID = (String.Empty & value).Trim
            End Set
            Get
                Return (_UserID)
            End Get
        End Property

        ''' <summary>
        ''' Stored as the text "1" or "0" because the value is sent verbatim on the AllTsksOfUsr
        ''' line.
        ''' </summary>
        Public Property AllTasksOfUser() As Boolean
            Set(ByVal value As Boolean)
                If value Then
                    _AllTasks = "1"
                Else
                    _AllTasks = "0"
                End If
            End Set
            Get
                Return (_AllTasks.Equals("1"))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The data class is used for userid/content checking
    ''' </summary>
    Public Class KsDx2UserCheck : Inherits KsDx2DataTransmissionBase

        ''' <summary>
        ''' The user id to check
        ''' </summary>
        Private _UserID As String

        ''' <summary>
        ''' Holds the clear content before sending. After receiving, it first holds the wire form
        ''' (Base64 ciphertext when encrypted) and then the decrypted text.
        ''' </summary>
        Private _ContentData As String

        ''' <summary>
        ''' 1=crypted, else any other value
        ''' </summary>
        Private _IsCrypted As String

        ''' <summary>
        ''' to observe if a content was changed
        ''' </summary>
        Private _CryptChk As String

        ''' <summary>
        ''' Object for common crypt operations (en-/decode)
        ''' </summary>
        Private _CryptionObj As IKsDx2CryptionInterf

        ''' <summary>
        ''' Signal for easy handling of DEX/2 datatypes
        ''' </summary>
        Private _IsDecoded As Boolean

        ''' <summary>
        ''' Signal for easy handling of DEX/2 datatypes
        ''' </summary>
        Private _IsEncoded As Boolean

        ''' <summary>
        ''' True when the codecheck operations was failed
        ''' </summary>
        Private _IsCryptFailed As Boolean

        Public Sub New()
            MyBase.New("UserCheck")
            _UserID = String.Empty
            _ContentData = String.Empty
            _IsCrypted = "0" '(Not defined)
            _CryptChk = String.Empty
            _CryptionObj = Nothing
            _IsDecoded = False
            _IsEncoded = False
            _IsCryptFailed = False
        End Sub

        Public Sub New(ByVal xUserId As String, ByVal ChkContent As String, ByVal CrptObj As IKsDx2CryptionInterf)
            MyBase.New("UserCheck")
            _UserID = String.Empty
            _ContentData = String.Empty
            _IsCrypted = "0"
            _CryptChk = String.Empty
            _CryptionObj = Nothing
            _IsDecoded = False
            _IsEncoded = False
            _IsCryptFailed = False
            'The simpliest way to initialize this object:
            _CryptionObj = CrptObj
            ' Both setters trim, so leading or trailing blanks in the content are neither sent nor
            ' hashed.
            CheckContent = ChkContent
            UserID = xUserId
        End Sub


        ''' <summary>
        ''' Builds the check frame. IsCrypted is recomputed from whether CryptionObj is set, so a
        ''' previously received flag does not carry over. With a cryption object, the content goes
        ''' out as Base64 ciphertext plus a CryptChk line holding the hash of the clear content;
        ''' without one, it goes out as clear text.
        ''' </summary>
        Protected Overrides Function GetDataToSend(ByRef Data As String) As Boolean
            Try
                Dim Tmp As New Text.StringBuilder
                If Not CryptionObj Is Nothing Then
                    _IsCrypted = "1"
                Else
                    _IsCrypted = "0"
                End If
                With Tmp
                    .AppendLine("$$Dx2Start$$")
                    .AppendLine("Dx2Type:" & Dx2Datatype)
                    .AppendLine("UserID:" & Convert.ToBase64String((New Text.UnicodeEncoding).GetBytes(UserID)))

                    Dim dtStr As String = String.Empty
                    If _IsCrypted.Equals("1") And Not CryptionObj Is Nothing Then
                        'MAIN FOR CLIENT SIDE CRYPTED OR NOT CRYPTED DATA 
                        CryptionObj.Clear(True, False)
                        ' The content is added as UTF-8 text and read back as Base64, so the
                        ' ciphertext fits on one line.
                        If CryptionObj.AddDataToEncode(CheckContent, False) Then
                            If CryptionObj.DataEncode Then
                                If CryptionObj.GetEncodedData(dtStr, True) Then
                                    .AppendLine("Content:" & dtStr)
                                    .AppendLine("CryptChk:" & CryptionObj.GetCodeChkData(CheckContent))
                                    _IsEncoded = True
                                Else
                                    ' Any failed crypt step returns False before Data is assigned,
                                    ' so the caller's Data keeps its previous value and IsEncoded
                                    ' is not set.
                                    Return (False)
                                End If
                            Else
                                Return (False)
                            End If
                        Else
                            Return (False)
                        End If
                    Else
                        .AppendLine("Content:" & CheckContent)
                    End If
                    .AppendLine("IsCrypted:" & _IsCrypted)
                    .AppendLine("§§Dx2End§§")
                End With
                Data = Tmp.ToString
                Tmp = Nothing
                Return (True)
            Catch ex As Exception
                Data = String.Empty
                Return (False)
            End Try
        End Function

        ''' <summary>
        ''' Parses the frame into the fields, then decrypts when IsCrypted is "1". Returns True in
        ''' three cases: the content is clear; it is marked encrypted but no cryption object is set
        ''' (IsDecoded then stays False); or decryption succeeds and any CryptChk hash that came
        ''' matches. Any failed crypt step returns False.
        ''' </summary>
        Protected Overrides Function SetReceivedData(ByRef Data As String) As Boolean
            Try
                Dim Tmp As New StringReader(Data)
                Dim Nw As String = Nothing
                Dim Result As Boolean = True

                _IsDecoded = False '2 be sure

                Do
                    Nw = Tmp.ReadLine

                    If Not String.IsNullOrEmpty(Nw) Then
                        Select Case True
                            Case Nw.StartsWith("Content:") : _ContentData = Nw.Substring("Content:".Length)
                            Case Nw.StartsWith("IsCrypted:") : _IsCrypted = Nw.Substring("IsCrypted:".Length)
                            ' MustAnswer belongs to the base class and becomes True only for the
                            ' value "1".
                            Case Nw.StartsWith("MustAnswer:") : MustAnswer = Nw.Substring("MustAnswer:".Length).Equals("1")
                            Case Nw.StartsWith("UserID:")
                                _UserID = (New Text.UnicodeEncoding).GetString(Convert.FromBase64String( _
                                                                Nw.Substring("UserID:".Length)))
                            Case Nw.StartsWith("CryptChk:") : _CryptChk = Nw.Substring("CryptChk:".Length)
                        End Select
                    End If
                Loop Until Nw Is Nothing
                IsComplete = True '2 be sure

                If IsCrypted Then
                    If CryptionObj Is Nothing Then
                        _IsDecoded = False
                    Else
                        CryptionObj.Clear(False, True)
                        ' The decode-side buffers are cleared first. The received content is then
                        ' read as Base64 and the result as UTF-8 text, mirroring the send path.
                        If CryptionObj.AddDataToDecode(CheckContent, True) Then
                            If CryptionObj.DataDecode Then
                                Dim ClrTxt As String = String.Empty
                                If CryptionObj.GetDecodedData(ClrTxt, False) Then
                                    _IsDecoded = True

                                    '3 test the cryption quality [IF CONTENT WAS CHANGED]
                                    If Not String.IsNullOrEmpty(_CryptChk) Then
                                        ' The hash is taken over the decrypted text before the
                                        ' setter trims it, while the sender hashed the already
                                        ' trimmed content.
                                        _IsCryptFailed = Not CryptionObj.ChkData(ClrTxt, _CryptChk)
                                        Result = Not _IsCryptFailed 'failed or not
                                    End If

                                    'the result must be in CheckContent
                                    CheckContent = ClrTxt 'Decrypted data is now in content
                                Else
                                    Return (False)
                                End If
                            Else
                                Return (False)
                            End If
                        Else
                            Return (False)
                        End If
                    End If
                End If

                Return (Result)
            Catch mEx As Exception
                FormatErr = True
                _IsDecoded = False '3 be sure
                Return (False)
            End Try
        End Function


        ''' <summary>
        ''' Returns/sets the user id for checking
        ''' </summary>
        Public Property UserID() As String
            Set(ByVal value As String)
                _UserID = (String.Empty & value).Trim
            End Set
            Get
                Return (_UserID)
            End Get
        End Property

        ''' <summary>
        ''' Returns/sets the content (after first receiving) for checking
        ''' </summary>
        ''' <remarks>In this property, the information (clear or cipher), that the content 
        ''' is encoded, is held. This information is identified against the flag IsCrypted or getted with this property</remarks>
        Public Property CheckContent() As String
            Set(ByVal value As String)
                _ContentData = (String.Empty & value).Trim
            End Set
            Get
                Return (_ContentData)
            End Get
        End Property

        ''' <summary>
        ''' Returns true when, the content is crypted
        ''' </summary>
        Public ReadOnly Property IsCrypted() As Boolean
            Get
                ' Any received value other than exactly "1" counts as not encrypted.
                Return (_IsCrypted.Equals("1"))
            End Get
        End Property

        ''' <summary>
        ''' Returns/sets the object for crypt operations
        ''' </summary>
        Public Property CryptionObj() As IKsDx2CryptionInterf
            Set(ByVal value As IKsDx2CryptionInterf)
                _CryptionObj = value
            End Set
            Get
                Return (_CryptionObj)
            End Get
        End Property

        Public ReadOnly Property IsDecoded() As Boolean
            Get
                Return (_IsDecoded)
            End Get
        End Property

        Public ReadOnly Property IsEncoded() As Boolean
            Get
                Return (_IsEncoded)
            End Get
        End Property

        ''' <summary>
        ''' Exposes the base class FormatErr flag, which is set when parsing a received frame
        ''' throws.
        ''' </summary>
        Public ReadOnly Property IsFormatErr() As Boolean
            Get
                Return (FormatErr)
            End Get
        End Property

        Public ReadOnly Property IsCryptFailed() As Boolean
            Get
                Return (_IsCryptFailed)
            End Get
        End Property
    End Class

End Namespace
