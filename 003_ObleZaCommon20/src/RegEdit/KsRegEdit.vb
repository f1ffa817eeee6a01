' Stores and retrieves application settings in the Windows registry under either the current-user
' or the local-machine hive, picked by an IsUser flag on every call. OpenRegKey is the shared
' entry point that opens, and optionally creates, a key; the typed ReadKey and WriteKey overloads
' build on it and always close the handle they obtain. Value-returning ReadKey wrappers call the
' ByRef ReadKey overloads and fall back to the caller's default when those report failure. Errors
' are not thrown to callers: each method catches them, records the exception in _LastException,
' and signals failure through its return value, so callers inspect HasException or LastException
' after a call.
Imports Microsoft.Win32
Imports System.Security
Imports System.Drawing


Namespace RegEdit
''' <summary>
''' One instance keeps one _LastException and one _FlushData, shared by all its methods, so the
''' error state after a call belongs to the most recent call only. Fonts are stored as Base64 text,
''' Colors as ARGB integers, and Point, Size and Rectangle as semicolon-separated integers.
''' </summary>
Public Class KsRegEdit
    '==============
    Protected Const cFntFamily As String = "Microsoft Sans Serif"
    ''' <summary>
    ''' Exception caught by the most recent call, or Nothing; most public methods clear it on entry,
    ''' so it reflects only the last operation.
    ''' </summary>
    Private _LastException As Exception = Nothing

    ''' <summary>
    ''' When True, every WriteKey overload flushes the key before closing it, so the write is
    ''' committed at once.
    ''' </summary>
    Private _FlushData As Boolean = False


    ''' <summary>
    ''' True when the last call caught any exception; a False return from a method with HasException
    ''' False means the key or value was simply absent.
    ''' </summary>
    Public ReadOnly Property HasException() As Boolean
        Get
            Return (_LastException IsNot Nothing)
        End Get
    End Property


    ''' <summary>
    ''' TypeOf also matches subclasses, so any exception derived from SecurityException counts here.
    ''' </summary>
    Public ReadOnly Property HasSecurityExcpt() As Boolean
        Get
            If _LastException Is Nothing OrElse (TypeOf (_LastException) IsNot SecurityException) Then Return False
            Return True
        End Get
    End Property


    Public ReadOnly Property HasUnauthorizedExcpt() As Boolean
        Get
            If _LastException Is Nothing OrElse (TypeOf (_LastException) IsNot UnauthorizedAccessException) Then Return False
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Gives the raw exception for cases the two typed checks above do not cover, such as argument
    ''' or format errors.
    ''' </summary>
    Public ReadOnly Property LastException() As Exception
        Get
            Return _LastException
        End Get
    End Property


    ''' <summary>
    ''' Read by the Finally block of every WriteKey overload.
    ''' </summary>
    Public Property FlushData() As Boolean
        Get
            Return _FlushData
        End Get
        Set(Value As Boolean)
            _FlushData = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns an open key that the caller owns and must Close, or Nothing when the key is missing
    ''' and Create is False, or when opening failed; only the failure case leaves _LastException
    ''' set.
    ''' </summary>
    Public Function OpenRegKey(ByVal IsUser As Boolean, ByVal Key As String, ByVal Write As Boolean,
                               ByVal Create As Boolean) As RegistryKey
        Try
            _LastException = Nothing

            Dim RKey As RegistryKey = Nothing
            If IsUser Then
                RKey = Registry.CurrentUser.OpenSubKey(Key, Write)
            Else
                RKey = Registry.LocalMachine.OpenSubKey(Key, Write)
            End If
            ' Reached only when the plain open found nothing, so an existing key is never
            ' recreated.
            If RKey Is Nothing And Create Then
                If IsUser Then
                    RKey = Registry.CurrentUser.CreateSubKey(Key)
                    ' CreateSubKey hands back a writable handle; it is closed and the key reopened
                    ' so the returned handle carries exactly the access the Write flag asked for.
                    If RKey IsNot Nothing Then RKey.Close()
                    RKey = Registry.CurrentUser.OpenSubKey(Key, Write)
                Else
                    RKey = Registry.LocalMachine.CreateSubKey(Key)
                    If RKey IsNot Nothing Then RKey.Close()
                    RKey = Registry.LocalMachine.OpenSubKey(Key, Write)
                End If
            End If
            ' Nothing here with no exception recorded means the key is absent and creation was not
            ' requested, or the reopen still found nothing.
            Return RKey
        Catch R_Ex As Exception
            ' Security and access-rights failures land here too; HasSecurityExcpt and
            ' HasUnauthorizedExcpt tell them apart.
            _LastException = R_Ex
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Opens read-only, so only read access is needed; the handle is closed in Finally whatever the
    ''' outcome.
    ''' </summary>
    Public Function KeyExists(ByVal IsUser As Boolean, ByVal KeyName As String) As Boolean
        Dim RKey As RegistryKey = Nothing
        Try
            _LastException = Nothing


            If IsUser Then
                RKey = Registry.CurrentUser.OpenSubKey(KeyName, False)
            Else
                RKey = Registry.LocalMachine.OpenSubKey(KeyName, False)
            End If
            ' The Finally block runs after this result is computed and closes the handle.
            Return (RKey IsNot Nothing)

        Catch R_Ex As Exception
            ' False here does not prove the key is absent; an unreadable key also yields False,
            ' with the exception kept in LastException.
            _LastException = R_Ex
            Return False

        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' A missing key and a missing value both return False without an exception; HasException
    ''' separates these from access failures.
    ''' </summary>
    Public Function ValueExists(ByVal IsUser As Boolean, ByVal KeyName As String,
                                ByVal ValueName As String) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing

            If IsUser Then
                RKey = Registry.CurrentUser.OpenSubKey(KeyName, False)
            Else
                RKey = Registry.LocalMachine.OpenSubKey(KeyName, False)
            End If

            If RKey Is Nothing Then Return False
            ' Compares against the stored names with the default string equality, so the case of
            ' ValueName must match the stored name exactly.
            Return RKey.GetValueNames().Contains(ValueName)

        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False

        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Probes what the caller may do with a key and reports it through the five ByRef flags; the
    ''' return value only says whether the probe itself ran without an unexpected error. When
    ''' writable, it creates and deletes a child named KsTestKey under the key. Unlike the other
    ''' methods it does not clear _LastException on entry, so LastException may still hold an
    ''' earlier error after a True result.
    ''' </summary>
    Public Function CheckKeyAccess(ByVal IsUser As Boolean, ByVal KeyName As String, ByRef KeyExists As Boolean,
                                   ByRef KeyCanRead As Boolean, ByRef KeyCanWrite As Boolean,
                                   ByRef KeyCanCreate As Boolean, ByRef KeyCanDelete As Boolean) As Boolean

        Dim RKeyR As RegistryKey = Nothing
        Dim RKeyT As RegistryKey = Nothing

        Try
            ' The function result starts True; the later Return Nothing statements convert to
            ' False for this Boolean function.
            CheckKeyAccess = True
            ' All flags start False so that an early return leaves only the proven capabilities
            ' set.
            KeyExists = False : KeyCanRead = False : KeyCanWrite = False : KeyCanCreate = False : KeyCanDelete = False

            'test, if regkey exists and is readable
            Try
                If IsUser Then   'HKEY_CURRENT_USER
                    RKeyR = Registry.CurrentUser.OpenSubKey(KeyName, False)
                Else  'HKEY_LOCAL_MACHINE
                    RKeyR = Registry.LocalMachine.OpenSubKey(KeyName, False)
                End If
                ' KeyCanRead is set True whenever the read-only open did not throw, including the
                ' case where the key does not exist.
                KeyExists = (RKeyR IsNot Nothing)
                KeyCanRead = True
                ' A missing key ends the probe with KeyExists False, KeyCanRead True and all write
                ' flags False.
                If RKeyR Is Nothing Then Return True
                RKeyR.Close() : RKeyR = Nothing

                'test, if regkey is writeable
                Try
                    If IsUser Then   'HKEY_CURRENT_USER
                        ' Reopens the same key asking for write access; a refusal surfaces as one
                        ' of the two exception types caught below.
                        RKeyR = Registry.CurrentUser.OpenSubKey(KeyName, True)
                    Else  'HKEY_LOCAL_MACHINE
                        RKeyR = Registry.LocalMachine.OpenSubKey(KeyName, True)
                    End If
                    ' When the write open succeeds, RKeyR stays open and is the parent used for
                    ' the create and delete tests.
                    KeyCanWrite = (RKeyR IsNot Nothing)

                Catch RSecEx As SecurityException
                    ' Denied write access is an expected answer, not an error: KeyCanWrite stays
                    ' False and nothing is recorded.
                    If RKeyR IsNot Nothing Then RKeyR.Close()
                    RKeyR = Nothing
                Catch RUaEx As UnauthorizedAccessException
                    If RKeyR IsNot Nothing Then RKeyR.Close()
                    RKeyR = Nothing
                Catch R_Ex As Exception
                    ' Any other failure aborts the probe with False; the outer Finally still
                    ' closes the handles.
                    _LastException = R_Ex
                    Return False
                End Try

                'test, if regkey is creatable and deleteable
                'only necessary, if write is allowed
                If KeyCanWrite = True Then
                    ' Opened read-only only to learn whether a KsTestKey child is already there.
                    RKeyT = RKeyR.OpenSubKey("KsTestKey")
                    'to be on the save side; only try, if key does not exists...

                    If RKeyT IsNot Nothing Then
                        Try
                            'exist, so may be creatable 
                            RKeyT.Close() : RKeyT = Nothing
                            ' An existing KsTestKey is deleted first so the create test starts
                            ' from absence; DeleteSubKey refuses a key that has child keys, which
                            ' takes the generic catch and ends the probe with False.
                            RKeyR.DeleteSubKey("KsTestKey")
                            KeyCanDelete = True
                        Catch RSecEx As SecurityException
                        Catch RUaEx As UnauthorizedAccessException
                        Catch R_Ex As Exception
                            _LastException = R_Ex
                            ' Return Nothing yields False here, so an unexpected delete error
                            ' reports the probe as failed.
                            Return Nothing
                        End Try
                    End If

                    Try
                        ' CreateSubKey also succeeds when the key already exists, which is why the
                        ' earlier delete matters for a meaningful KeyCanCreate.
                        RKeyT = RKeyR.CreateSubKey("KsTestKey")
                        KeyCanCreate = (RKeyT IsNot Nothing)
                    Catch RSecEx As SecurityException
                    Catch RUaEx As UnauthorizedAccessException
                    Catch R_Ex As Exception
                        _LastException = R_Ex
                        Return Nothing
                    End Try

                    If RKeyT IsNot Nothing Then
                        Try
                            'may be deleteable???
                            RKeyT.Close() : RKeyT = Nothing
                            ' Removes the test key again so the probe leaves the key as it found
                            ' it; success sets KeyCanDelete.
                            RKeyR.DeleteSubKey("KsTestKey")
                            KeyCanDelete = True
                        Catch RSecEx As SecurityException
                        Catch RUaEx As UnauthorizedAccessException
                        Catch R_Ex As Exception
                            _LastException = R_Ex
                            Return Nothing
                        End Try
                    End If
                End If
            Catch RSecEx As SecurityException
                ' Reached when even the read-only open is refused; all flags stay False, including
                ' KeyExists, because existence could not be checked.
                Return True  'return true, no readable key usually is no error
            Catch RUaEx As UnauthorizedAccessException
                Return True  'return true, no readable key usually is no error
            Catch R_Ex As Exception
                _LastException = R_Ex
                ' Return Nothing converts to False for this Boolean function.
                Return Nothing
            End Try


        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False

        Finally
            ' Runs for every exit path, including the early returns inside the nested blocks, so
            ' neither handle is left open.
            If RKeyR IsNot Nothing Then RKeyR.Close()
            If RKeyT IsNot Nothing Then RKeyT.Close()
        End Try
    End Function


    ''' <summary>
    ''' Removes child key SubKeyName below KeyName. With CompleteTree False, DeleteSubKey throws
    ''' when the child has child keys of its own; both paths throw when the child does not exist, so
    ''' a missing child returns False with the exception recorded.
    ''' </summary>
    Public Function DeleteKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal SubKeyName As String,
                              ByVal CompleteTree As Boolean) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            DeleteKey = True
            _LastException = Nothing

            If IsUser Then
                RKey = Registry.CurrentUser.OpenSubKey(KeyName, True)
            Else
                RKey = Registry.LocalMachine.OpenSubKey(KeyName, True)
            End If

            ' A missing parent key returns False without recording an exception.
            If RKey Is Nothing Then Return False

            If CompleteTree Then
                RKey.DeleteSubKeyTree(SubKeyName)
            Else
                RKey.DeleteSubKey(SubKeyName)
            End If

        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False

        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Deleting a value that is not there counts as success; a missing key counts as failure.
    ''' </summary>
    Public Function DeleteValue(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing

            DeleteValue = True
            If IsUser Then
                RKey = Registry.CurrentUser.OpenSubKey(KeyName, True)
            Else
                RKey = Registry.LocalMachine.OpenSubKey(KeyName, True)
            End If

            If RKey Is Nothing Then Return False

            Dim TestObj As Object = RKey.GetValue(ValueName)
            ' GetValue yields Nothing only when the value is absent, so an already-missing value
            ' returns True without a write.
            If TestObj Is Nothing Then Return True

            RKey.DeleteValue(ValueName)
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try

    End Function


    ''' <summary>
    ''' Returns Nothing for a missing key or an error, and an empty array for a key that exists but
    ''' has no child keys.
    ''' </summary>
    Public Function GetSubkeys(ByVal IsUser As Boolean, ByVal KeyName As String) As String()
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing

            ' OpenRegKey clears and may set _LastException again, so a missing key returns Nothing
            ' with no exception recorded, while a refused open returns Nothing with the exception
            ' kept.
            RKey = OpenRegKey(IsUser, KeyName, False, False)

            If RKey Is Nothing Then Return Nothing

            Return RKey.GetSubKeyNames()

        Catch R_Ex As Exception
            _LastException = R_Ex
            Return Nothing

        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Same result rules as GetSubkeys, but lists the value names of the key; the unnamed default
    ''' value appears as an empty string when it is set.
    ''' </summary>
    Public Function GetValues(ByVal IsUser As Boolean, ByVal KeyName As String) As String()
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing

            RKey = OpenRegKey(IsUser, KeyName, False, False)

            If RKey Is Nothing Then Return Nothing

            Return RKey.GetValueNames()

        Catch R_Ex As Exception
            _LastException = R_Ex
            Return Nothing

        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Each ByRef ReadKey overload follows one pattern: the result starts True, a missing key
    ''' yields DefaultVal, and a caught exception yields False with a fallback in Value.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByRef Value As Boolean, ByVal DefaultVal As Boolean) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            ReadKey = True

            RKey = OpenRegKey(IsUser, KeyName, False, False)
            If RKey Is Nothing Then
                Value = DefaultVal
            Else
                ' GetValue returns an Object and the assignment converts it at run time; WriteKey
                ' stores Booleans as the text True or False, which converts back, while
                ' unconvertible data throws and takes the catch below.
                Value = RKey.GetValue(ValueName, DefaultVal)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            ' On failure Value still receives the default, and the result is False.
            Value = DefaultVal
            Return False
        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Reads a value as text; DWORD data written by the Integer or Color WriteKey overloads comes
    ''' back as its decimal text.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                                            ByRef Value As String, ByVal DefaultVal As String) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            ReadKey = True

            RKey = OpenRegKey(IsUser, KeyName, False, False)

            ' Concatenating with an empty string turns a Nothing default into an empty string, so
            ' Value is never Nothing when the value is missing.
            DefaultVal = "" & DefaultVal
            If RKey Is Nothing Then
                Value = DefaultVal
            Else
                ' A missing value returns the normalised default; existing data of any type is
                ' converted to String at run time.
                Value = RKey.GetValue(ValueName, DefaultVal)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Value = "" & DefaultVal
            Return False
        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' WriteKey stores an Integer as a DWORD, so reading it back needs no text conversion.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByRef Value As Integer, ByVal DefaultVal As Integer) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            ReadKey = True

            RKey = OpenRegKey(IsUser, KeyName, False, False)

            If RKey Is Nothing Then
                Value = DefaultVal
            Else
                ' Text or other data is converted at run time; data that does not fit an Integer
                ' throws and takes the catch below.
                Value = RKey.GetValue(ValueName, DefaultVal)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            ' On failure Value gets 0, not DefaultVal; the value-returning wrapper still hands the
            ' caller DefaultVal because the result is False.
            Value = 0
            Return False
        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' WriteKey passes a Long to SetValue, which stores it as its text form, so this read relies on
    ''' converting that text back.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByRef Value As Long, ByVal DefaultVal As Long) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            ReadKey = True

            RKey = OpenRegKey(IsUser, KeyName, False, False)

            If RKey Is Nothing Then
                Value = DefaultVal
            Else
                ' Text such as 12345678901 converts to the Long 12345678901; anything unparsable
                ' throws and takes the catch below.
                Value = RKey.GetValue(ValueName, DefaultVal)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Value = 0
            Return False
        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' WriteKey stores a date through its text form in the current culture, so a read under a
    ''' different culture setting may fail to parse.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByRef Value As Date, ByVal DefaultVal As Date) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            ReadKey = True

            RKey = OpenRegKey(IsUser, KeyName, False, False)

            If RKey Is Nothing Then
                Value = DefaultVal
            Else
                ' A missing value returns DefaultVal unchanged; stored text is parsed to a Date at
                ' run time.
                Value = RKey.GetValue(ValueName, DefaultVal)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Value = Nothing
            Return False
        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Singles are stored as text as well, so the decimal separator follows the current culture on
    ''' both write and read.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByRef Value As Single, ByVal DefaultVal As Single) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            ReadKey = True

            RKey = OpenRegKey(IsUser, KeyName, False, False)

            If RKey Is Nothing Then
                Value = DefaultVal
            Else
                Value = RKey.GetValue(ValueName, DefaultVal)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Value = 0.0
            Return False
        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Reads a Font stored by the Font WriteKey overload as Base64 of its BinaryFormatter form.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByRef Value As System.Drawing.Font,
                            ByVal DefaultVal As System.Drawing.Font) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            ReadKey = True

            RKey = OpenRegKey(IsUser, KeyName, False, False)

            If RKey Is Nothing Then
                Value = DefaultVal
            Else
                Try
                    ' An empty string default makes a missing value and an empty stored value take
                    ' the same path to DefaultVal.
                    Dim StrSerial As String = RKey.GetValue(ValueName, "")
                    If String.IsNullOrEmpty(StrSerial) Then
                        Value = DefaultVal
                    Else
                        ' The formatter is given FontSerialBinder before any bytes are read, so a
                        ' stream naming any other type is rejected.
                        Dim RBinFormer As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                        RBinFormer.Binder = New FontSerialBinder()
                        Dim R_Memory = New System.IO.MemoryStream(Convert.FromBase64String(StrSerial))
                        R_Memory.Position = 0

                        ' CType fails for a graph whose root is not a Font, which is handled by
                        ' the inner catch.
                        Value = CType(RBinFormer.Deserialize(R_Memory), System.Drawing.Font)
                    End If
                Catch R_Ex As Exception
                    ' Any decode or deserialisation failure quietly falls back to DefaultVal; no
                    ' exception is recorded and the result stays True.
                    Value = DefaultVal
                End Try
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            ' Only failures outside the decoding step reach here; Value gets a fresh cFntFamily
            ' font at size 8 rather than DefaultVal.
            Value = New Drawing.Font(cFntFamily, 8)
            Return False
        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Colors are stored as one ARGB integer, the form written by the Color WriteKey overload.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByRef Value As Color,
                            ByVal DefaultVal As Color) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            ReadKey = True

            RKey = OpenRegKey(IsUser, KeyName, False, False)

            If RKey Is Nothing Then
                Value = DefaultVal
            Else
                ' The default is passed as its ARGB integer so a missing value converts back to
                ' the same colour.
                Dim R_ColorID As Integer = DefaultVal.ToArgb
                ' GetValue returns an Object, so the FromArgb overload is chosen at run time; a
                ' stored integer selects the integer form.
                Value = Color.FromArgb(RKey.GetValue(ValueName, R_ColorID))
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Value = Color.Black
            Return False
        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Points are stored as text of the form X;Y, for example 10;20.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByRef Value As Point, ByVal DefaultVal As Point) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            ReadKey = True

            RKey = OpenRegKey(IsUser, KeyName, False, False)

            If RKey Is Nothing Then
                Value = DefaultVal
            Else
                ' A missing value yields an empty string, which DeserialSDData cannot parse, so
                ' the result is False and DefaultVal is not copied into Value here.
                Dim StrSerial As String = RKey.GetValue(ValueName, String.Empty)
                ' The parse result becomes the return value; a failed parse leaves its
                ' FormatException in LastException although the outer catch never ran.
                ReadKey = DeserialSDData(StrSerial, Value)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Value = Nothing
            Return False
        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Rectangles are stored as X;Y;Width;Height, for example 1;2;30;40.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByRef Value As Rectangle, ByVal DefaultVal As Rectangle) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            ReadKey = True

            RKey = OpenRegKey(IsUser, KeyName, False, False)

            If RKey Is Nothing Then
                Value = DefaultVal
            Else
                ' As with Point, a missing value gives an empty string and a False result; the
                ' value-returning wrapper then returns DefaultVal.
                Dim StrSerial As String = RKey.GetValue(ValueName, String.Empty)
                ReadKey = DeserialSDData(StrSerial, Value)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Value = Nothing
            Return False
        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Sizes are stored as Width;Height, for example 640;480.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByRef Value As Size, ByVal DefaultVal As Size) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            ReadKey = True

            RKey = OpenRegKey(IsUser, KeyName, False, False)

            If RKey Is Nothing Then
                Value = DefaultVal
            Else
                Dim StrSerial As String = RKey.GetValue(ValueName, String.Empty)
                ReadKey = DeserialSDData(StrSerial, Value)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Value = Nothing
            Return False
        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Value must be an existing object, because it is filled in place through FromDataString
    ''' rather than replaced.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByRef Value As IKsRegStrSerialInterf,
                            ByVal DefaultVal As IKsRegStrSerialInterf) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            ReadKey = True
            ' The function result is already True, but this Return False overrides it, so a
            ' Nothing target returns False without touching the registry.
            If Value Is Nothing Then Return False

            RKey = OpenRegKey(IsUser, KeyName, False, False)

            ' A missing key copies the default's data string into Value, or an empty string when
            ' there is no default, and returns True.
            If RKey Is Nothing Then
                If DefaultVal IsNot Nothing Then
                    Value.FromDataString(DefaultVal.ToDataString)
                Else
                    Value.FromDataString("")
                End If
            Else
                Dim StrSerial As String = RKey.GetValue(ValueName, String.Empty)
                ' When the key exists, the result is whatever FromDataString reports for the
                ' stored text, an empty string when the value is absent; DefaultVal is not used on
                ' this path.
                Return Value.FromDataString(StrSerial)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        Finally
            If RKey IsNot Nothing Then
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' The value-returning overloads wrap the ByRef ones: True gives the read value, False gives
    ''' DefaultVal, so callers always get a usable value.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal DefaultVal As Boolean) As Boolean
        Dim R_Value As Boolean
        Try
            _LastException = Nothing

            ' The inner call clears and may set _LastException again, so HasException after this
            ' wrapper reflects the inner read.
            If ReadKey(IsUser, KeyName, ValueName, R_Value, DefaultVal) Then
                Return R_Value
            End If

            ' Reached when the inner read failed, for instance when stored text cannot convert to
            ' Boolean.
            Return DefaultVal
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Normalises a Nothing default to an empty string first, so this overload never returns
    ''' Nothing.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal DefaultVal As String) As String
        Dim R_Value As String
        Try
            _LastException = Nothing

            ' Also makes R_Value start as the normalised default before the ByRef call.
            DefaultVal = "" & DefaultVal
            R_Value = DefaultVal

            If ReadKey(IsUser, KeyName, ValueName, R_Value, DefaultVal) Then
                Return R_Value
            End If

            Return DefaultVal
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return DefaultVal
        End Try
    End Function


    ''' <summary>
    ''' A missing key, a missing value and a failed conversion all return DefaultVal.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal DefaultVal As Integer) As Integer
        Dim R_Value As Integer
        Try
            _LastException = Nothing

            If ReadKey(IsUser, KeyName, ValueName, R_Value, DefaultVal) Then
                Return R_Value
            End If

            ' The inner overload puts 0 in R_Value on failure, which is why the default is
            ' returned here instead.
            Return DefaultVal
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return 0
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as the Integer wrapper, with the stored text converted to Long.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal DefaultVal As Long) As Long
        Dim R_Value As Long
        Try
            _LastException = Nothing

            If ReadKey(IsUser, KeyName, ValueName, R_Value, DefaultVal) Then
                Return R_Value
            End If

            Return DefaultVal
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return 0
        End Try
    End Function


    ''' <summary>
    ''' Same pattern; a date that cannot be parsed returns DefaultVal.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal DefaultVal As Date) As Date
        Dim R_Value As Date
        Try
            _LastException = Nothing

            If ReadKey(IsUser, KeyName, ValueName, R_Value, DefaultVal) Then
                Return R_Value
            End If

            Return DefaultVal
        Catch R_Ex As Exception
            _LastException = R_Ex
            ' Nothing for a Date is its zero value, the default DateTime.
            Dim R_DefDate As Date
            R_DefDate = Nothing
            Return R_DefDate
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as the Integer wrapper, with culture-dependent text converted to Single.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal DefaultVal As Single) As Single
        Dim R_Value As Single
        Try
            _LastException = Nothing

            If ReadKey(IsUser, KeyName, ValueName, R_Value, DefaultVal) Then
                Return R_Value
            End If

            Return DefaultVal
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return 0.0
        End Try
    End Function


    ''' <summary>
    ''' Never returns Nothing: a Nothing default is replaced before the read, and the catch builds a
    ''' font as well.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal DefaultVal As System.Drawing.Font) As System.Drawing.Font
        Try
            _LastException = Nothing

            Dim R_Value As System.Drawing.Font = Nothing
            ' Gives the inner read a real font to fall back to, so a missing value yields this
            ' size 8 font.
            If DefaultVal Is Nothing Then DefaultVal = New Drawing.Font(cFntFamily, 8)

            If ReadKey(IsUser, KeyName, ValueName, R_Value, DefaultVal) Then
                Return R_Value
            End If

            Return DefaultVal
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return New Drawing.Font(cFntFamily, 8)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as the other wrappers, using the ARGB integer form.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal DefaultVal As System.Drawing.Color) As System.Drawing.Color
        Dim R_Value As Color
        Try
            _LastException = Nothing

            If ReadKey(IsUser, KeyName, ValueName, R_Value, DefaultVal) Then
                Return R_Value
            End If

            Return DefaultVal
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return Color.Black
        End Try
    End Function


    ''' <summary>
    ''' A missing or unparsable value returns DefaultVal, since the inner Point read reports False.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal DefaultVal As Point) As Point
        Dim R_Value As Point
        Try
            _LastException = Nothing

            If ReadKey(IsUser, KeyName, ValueName, R_Value, DefaultVal) Then
                Return R_Value
            End If

            Return DefaultVal
        Catch R_Ex As Exception
            _LastException = R_Ex
            ' Nothing gives the zero Point, X and Y both 0.
            Dim R_DefPos As Point
            R_DefPos = Nothing
            Return R_DefPos
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as the Point wrapper for the four-part text form.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal DefaultVal As Rectangle) As Rectangle
        Dim R_Value As Rectangle
        Try
            _LastException = Nothing

            If ReadKey(IsUser, KeyName, ValueName, R_Value, DefaultVal) Then
                Return R_Value
            End If

            Return DefaultVal
        Catch R_Ex As Exception
            _LastException = R_Ex
            Dim R_DefRect As Rectangle
            R_DefRect = Nothing
            Return R_DefRect
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as the Point wrapper for the two-part Width;Height text form.
    ''' </summary>
    Public Function ReadKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal DefaultVal As Size) As Size
        Dim R_Value As Size
        Try
            _LastException = Nothing

            If ReadKey(IsUser, KeyName, ValueName, R_Value, DefaultVal) Then
                Return R_Value
            End If

            Return DefaultVal
        Catch R_Ex As Exception
            _LastException = R_Ex
            Dim R_DefSize As Size
            R_DefSize = Nothing
            Return R_DefSize
        End Try
    End Function


    ''' <summary>
    ''' Each WriteKey overload opens with Write and Create set, so missing keys along KeyName are
    ''' created. The result only reflects exceptions thrown here: a Nothing key skips the write and
    ''' the result stays True, with any open error left in LastException by OpenRegKey.
    ''' </summary>
    Public Function WriteKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                             ByVal Value As Boolean) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            WriteKey = True

            ' The handle comes from OpenRegKey and is closed in Finally, after an optional flush.
            RKey = OpenRegKey(IsUser, KeyName, True, True)

            If RKey IsNot Nothing Then
                ' SetValue stores a Boolean as its text, True or False, which the Boolean ReadKey
                ' converts back.
                RKey.SetValue(ValueName, Value)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        Finally
            If RKey IsNot Nothing Then
                ' The flush runs in Finally, so it also happens when SetValue threw, as long as
                ' the key was opened.
                If _FlushData Then
                    RKey.Flush()
                End If
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' A String is stored as text unchanged and is read back by the String ReadKey.
    ''' </summary>
    Public Function WriteKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                                             ByVal Value As String) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            WriteKey = True

            RKey = OpenRegKey(IsUser, KeyName, True, True)

            If RKey IsNot Nothing Then
                RKey.SetValue(ValueName, Value)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        Finally
            If RKey IsNot Nothing Then
                If _FlushData Then
                    RKey.Flush()
                End If
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' SetValue stores an Integer as a DWORD, the one numeric type here kept in binary form.
    ''' </summary>
    Public Function WriteKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal Value As Integer) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            WriteKey = True

            RKey = OpenRegKey(IsUser, KeyName, True, True)

            If RKey IsNot Nothing Then
                RKey.SetValue(ValueName, Value)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        Finally
            If RKey IsNot Nothing Then
                If _FlushData Then
                    RKey.Flush()
                End If
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' A Long is stored through its text form, for example 12345678901, not as a QWORD.
    ''' </summary>
    Public Function WriteKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal Value As Long) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            WriteKey = True

            RKey = OpenRegKey(IsUser, KeyName, True, True)

            If RKey IsNot Nothing Then
                RKey.SetValue(ValueName, Value)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        Finally
            If RKey IsNot Nothing Then
                If _FlushData Then
                    RKey.Flush()
                End If
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' A DateTime is stored as text produced by its ToString in the current culture, which the Date
    ''' ReadKey parses back.
    ''' </summary>
    Public Function WriteKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal Value As DateTime) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            WriteKey = True

            RKey = OpenRegKey(IsUser, KeyName, True, True)

            If RKey IsNot Nothing Then
                RKey.SetValue(ValueName, Value)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        Finally
            If RKey IsNot Nothing Then
                If _FlushData Then
                    RKey.Flush()
                End If
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' A Single is stored as text, so the decimal separator follows the current culture.
    ''' </summary>
    Public Function WriteKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal Value As Single) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            WriteKey = True

            RKey = OpenRegKey(IsUser, KeyName, True, True)

            If RKey IsNot Nothing Then
                RKey.SetValue(ValueName, Value)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        Finally
            If RKey IsNot Nothing Then
                If _FlushData Then
                    RKey.Flush()
                End If
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Serialises the Font with BinaryFormatter and stores it as Base64 text, the format the Font
    ''' ReadKey decodes through FontSerialBinder.
    ''' </summary>
    Public Function WriteKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                            ByVal Value As Font) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            WriteKey = True

            ' A Nothing font is replaced by a cFntFamily font at size 8 so something decodable is
            ' always written.
            If Value Is Nothing Then
                Value = New Drawing.Font(cFntFamily, 8)
            End If

            Dim StrSerial As String = String.Empty
            Try
                Dim RBinFormer As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                Dim R_Memory = New System.IO.MemoryStream()

                RBinFormer.Serialize(R_Memory, Value)
                StrSerial = Convert.ToBase64String(R_Memory.ToArray)
            Catch R_Ex As Exception
                ' A serialisation failure writes an empty string, which the Font ReadKey treats as
                ' missing and answers with its default.
                StrSerial = String.Empty
            End Try

            ' The key is opened only after serialisation, so the handle is never held while the
            ' font is being encoded.
            RKey = OpenRegKey(IsUser, KeyName, True, True)
            If RKey IsNot Nothing Then
                RKey.SetValue(ValueName, StrSerial)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        Finally
            If RKey IsNot Nothing Then
                If _FlushData Then
                    RKey.Flush()
                End If
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Stores the colour as one ARGB integer, which SetValue keeps as a DWORD.
    ''' </summary>
    Public Function WriteKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                                             ByVal Value As Color) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            WriteKey = True

            RKey = OpenRegKey(IsUser, KeyName, True, True)

            If RKey IsNot Nothing Then
                ' ToArgb packs alpha, red, green and blue into one Int32, so named and system
                ' colours are written by their current ARGB value, not by name.
                RKey.SetValue(ValueName, Value.ToArgb)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        Finally
            If RKey IsNot Nothing Then
                If _FlushData Then
                    RKey.Flush()
                End If
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Writes X;Y text; the value is written only if SerialSDData succeeds, otherwise the key is
    ''' left unchanged.
    ''' </summary>
    Public Function WriteKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                             ByVal Value As Point) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            WriteKey = True

            RKey = OpenRegKey(IsUser, KeyName, True, True)

            If RKey IsNot Nothing Then
                Dim StrSerial As String = String.Empty
                ' A False result from the formatter skips SetValue but does not change this
                ' method's True result; its exception stays in LastException.
                If SerialSDData(Value, StrSerial) Then
                    RKey.SetValue(ValueName, StrSerial)
                End If
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        Finally
            If RKey IsNot Nothing Then
                If _FlushData Then
                    RKey.Flush()
                End If
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Writes Width;Height text through SerialSDData, for example 640;480.
    ''' </summary>
    Public Function WriteKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                             ByVal Value As Size) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            WriteKey = True

            RKey = OpenRegKey(IsUser, KeyName, True, True)

            If RKey IsNot Nothing Then
                Dim StrSerial As String = String.Empty
                If SerialSDData(Value, StrSerial) Then
                    RKey.SetValue(ValueName, StrSerial)
                End If
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        Finally
            If RKey IsNot Nothing Then
                If _FlushData Then
                    RKey.Flush()
                End If
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Writes X;Y;Width;Height text through SerialSDData, for example 1;2;30;40.
    ''' </summary>
    Public Function WriteKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                             ByVal Value As Rectangle) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            WriteKey = True

            RKey = OpenRegKey(IsUser, KeyName, True, True)

            If RKey IsNot Nothing Then
                Dim StrSerial As String = String.Empty
                If SerialSDData(Value, StrSerial) Then
                    RKey.SetValue(ValueName, StrSerial)
                End If
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        Finally
            If RKey IsNot Nothing Then
                If _FlushData Then
                    RKey.Flush()
                End If
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Stores whatever ToDataString returns for Value; the matching ReadKey passes that text back
    ''' through FromDataString.
    ''' </summary>
    Public Function WriteKey(ByVal IsUser As Boolean, ByVal KeyName As String, ByVal ValueName As String,
                             ByVal Value As IKsRegStrSerialInterf) As Boolean
        Dim RKey As RegistryKey = Nothing

        Try
            _LastException = Nothing
            WriteKey = True

            RKey = OpenRegKey(IsUser, KeyName, True, True)

            If RKey IsNot Nothing Then
                Dim StrSerial As String = String.Empty
                ' A Nothing Value throws here, is caught below and returns False.
                RKey.SetValue(ValueName, Value.ToDataString)
            End If
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        Finally
            If RKey IsNot Nothing Then
                If _FlushData Then
                    RKey.Flush()
                End If
                RKey.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' The formatters below produce the semicolon text read back by DeserialSDData; each clears
    ''' _LastException on entry, so their own outcome replaces whatever the caller recorded before.
    ''' </summary>
    Private Function SerialSDData(ByVal Value As Point, ByRef Result As String) As Boolean
        Try
            _LastException = Nothing
            SerialSDData = True

            ' ToString uses the current culture, which for Integer leaves only a leading minus
            ' sign, so the text stays parseable.
            Result = Value.X.ToString & ";" & Value.Y.ToString
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Width first and Height second, matching the order DeserialSDData reads.
    ''' </summary>
    Private Function SerialSDData(ByVal Value As Size, ByRef Result As String) As Boolean
        Try
            _LastException = Nothing
            SerialSDData = True

            Result = Value.Width.ToString & ";" & Value.Height.ToString
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Field order X, Y, Width, Height must match DeserialSDData for Rectangle.
    ''' </summary>
    Private Function SerialSDData(ByVal Value As Rectangle, ByRef Result As String) As Boolean
        Try
            _LastException = Nothing
            SerialSDData = True

            ' Rectangle(1, 2, 30, 40) becomes 1;2;30;40.
            Result = Value.X.ToString & ";" & Value.Y.ToString & ";" &
                     Value.Width.ToString & ";" & Value.Height.ToString
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Splits the text on semicolons and parses the first two parts; an empty string gives one
    ''' empty part, so Parse throws and False is returned.
    ''' </summary>
    Private Function DeserialSDData(ByVal Value As String, ByRef Result As Size) As Boolean
        Dim R_StrParts() As String

        Try
            _LastException = Nothing
            DeserialSDData = True

            ' Parts beyond the second are ignored, so 640;480;9 still reads as 640 by 480.
            R_StrParts = Value.Split(CChar(";"))
            Result.Width = Integer.Parse(R_StrParts(0))
            Result.Height = Integer.Parse(R_StrParts(1))
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Fields are assigned one by one, so in 10;x the X of 10 is written into Result before the Y
    ''' parse fails and False is returned.
    ''' </summary>
    Private Function DeserialSDData(ByVal Value As String, ByRef Result As Point) As Boolean
        Dim R_StrParts() As String

        Try
            _LastException = Nothing
            DeserialSDData = True

            R_StrParts = Value.Split(CChar(";"))
            Result.X = Integer.Parse(R_StrParts(0))
            Result.Y = Integer.Parse(R_StrParts(1))
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Needs at least four parts; 1;2;30 fails on the missing fourth part after X, Y and Width are
    ''' already written into Result.
    ''' </summary>
    Private Function DeserialSDData(ByVal Value As String, ByRef Result As Rectangle) As Boolean
        Dim R_StrParts() As String

        Try
            _LastException = Nothing
            DeserialSDData = True

            ' Fields are written into Result as they are parsed, so a late failure leaves Result
            ' partly updated.
            R_StrParts = Value.Split(CChar(";"))
            Result.X = Integer.Parse(R_StrParts(0))
            Result.Y = Integer.Parse(R_StrParts(1))
            Result.Width = Integer.Parse(R_StrParts(2))
            Result.Height = Integer.Parse(R_StrParts(3))
        Catch R_Ex As Exception
            _LastException = R_Ex
            Return False
        End Try
    End Function


    'only font data may be restored from the registry
    Private NotInheritable Class FontSerialBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        ''' <summary>
        ''' BinaryFormatter calls this for each type named in the stream; the assembly name is
        ''' ignored and only the full type name is compared.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' Only these three type names are accepted: Font, FontStyle and GraphicsUnit.
            If typeName = GetType(Font).FullName Then Return GetType(Font)
            If typeName = GetType(FontStyle).FullName Then Return GetType(FontStyle)
            If typeName = GetType(GraphicsUnit).FullName Then Return GetType(GraphicsUnit)
            ' Any other name stops deserialisation; the Font ReadKey catches this and falls back
            ' to its default.
            Throw New System.Runtime.Serialization.SerializationException("Type not allowed: " & typeName)
        End Function
    End Class
End Class
End Namespace
