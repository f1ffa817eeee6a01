' Keeps registries of externally provided functions and data-transfer types, keyed by lowercased
' name, and settles key clashes by version. A QuavitoFctnInfoItem joins an extension-function
' attribute, a QuavitoFctnInfo (member, type and parameter names) and an assembly name, and can
' hold a created instance of the member's type. QuavitoFctnInfoDict keeps one item per key,
' preferring higher versions and items marked for use. On an indexed read it creates that instance
' by asking a thread notifier for the loaded assembly. QuavitoDtaTransfObjInfoDict keeps the
' highest version per type name; both dictionaries lock per instance for edits and share one
' static lock per class for BinaryFormatter round trips to byte arrays.
Imports System.Reflection
Imports Weltenor.Common.Exceptions
Imports Weltenor.Common.Threading

<Serializable()> _
<QuavitoCodeInfo("Max Beispiel", "2009-11-18", "1.0.0")> _
Public Class QuavitoFctnMgmtTypeExecption
    Inherits QuavitoBaseFctnException

    ''' <summary>
    ''' Type that caused the mismatch; only the constructors taking type names fill it, otherwise it
    ''' stays empty.
    ''' </summary>
    Private _TypeName1 As String = String.Empty
    Private _TypeName2 As String = String.Empty

    Sub New()
        MyBase.New("Datentypen passen nicht zueinander")
    End Sub
    Sub New(ByVal Message As String, ByVal [Function] As String, ByVal InnerException As Exception)
        MyBase.New(Message, [Function], InnerException)
    End Sub
    Sub New(ByVal Message As String, ByVal [Function] As String, ByVal TypeName1 As String)
        MyBase.New(Message + " -> Verursachender Typ: """ + TypeName1 + """", [Function])
        _TypeName1 = TypeName1
    End Sub
    Sub New(ByVal Message As String, ByVal [Function] As String, ByVal TypeName1 As String, ByVal TypeName2 As String)
        ' The names are appended to the message, e.g. Message "Bad", TypeName1 "A.X", TypeName2
        ' "A.Y" gives: Bad -> Verursacher: "A.X", gesucht/gefordert: "A.Y".
        MyBase.New(Message + " -> Verursacher: """ + TypeName1 + """, gesucht/gefordert: """ + TypeName2 + """", [Function])
        _TypeName1 = TypeName1
        _TypeName2 = TypeName2
    End Sub
    Sub New(ByVal Message As String, ByVal [Function] As String, ByVal TypeName1 As String, ByVal InnerException As Exception)
        MyBase.New(Message + " -> Verursachender Typ: """ + TypeName1 + """", [Function], InnerException)
        _TypeName1 = TypeName1
    End Sub
    Sub New(ByVal Message As String, ByVal [Function] As String, ByVal TypeName1 As String, ByVal TypeName2 As String, ByVal InnerException As Exception)
        MyBase.New(Message + " -> Verursacher: """ + TypeName1 + """, gesucht/gefordert: """ + TypeName2 + """", [Function], InnerException)
        _TypeName1 = TypeName1
        _TypeName2 = TypeName2
    End Sub

    Public ReadOnly Property TypeName1() As String
        Get
            Return _TypeName1
        End Get
    End Property
    Public ReadOnly Property TypeName2() As String
        Get
            Return _TypeName2
        End Get
    End Property

End Class

<Serializable()> _
<QuavitoCodeInfo("Max Beispiel", "2009-11-19", "1.0.0")> _
Public Class QuavitoFctnMgmtAssemblyLoadException
    Inherits QuavitoBaseFctnException

    Sub New()
        MyBase.New("Fehler beim (Nach-)Laden einer Assembly")
    End Sub
    Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
    Sub New(ByVal Message As String, ByVal [Function] As String)
        MyBase.New(Message, [Function])
    End Sub
    Sub New(ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub
    Sub New(ByVal Message As String, ByVal [Function] As String, ByVal InnerException As Exception)
        MyBase.New(Message, [Function], InnerException)
    End Sub

End Class

<Serializable()> _
<QuavitoCodeInfo("Max Beispiel", "2009-11-19", "1.0.0")> _
Public Class QuavitoFctnMgmtCheckAttributException
    Inherits QuavitoBaseFctnException

    Sub New()
        MyBase.New("Fehler beim (Nach-)Laden einer Assembly")
    End Sub
    Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
    Sub New(ByVal Message As String, ByVal [Function] As String)
        MyBase.New(Message, [Function])
    End Sub
    Sub New(ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub
    Sub New(ByVal Message As String, ByVal [Function] As String, ByVal InnerException As Exception)
        MyBase.New(Message, [Function], InnerException)
    End Sub

End Class

<Serializable()> _
<QuavitoCodeInfo("Max Beispiel", "2009-11-17", "0.8.0")> _
Public Class QuavitoFctnInfo

    Private mStrName As String = String.Empty
    ''' <summary>
    ''' Starts as an empty list, so a default-constructed info never returns Nothing here.
    ''' </summary>
    Private mStrParamNames As New List(Of String)
    Private mStrTypeName As String = String.Empty


    Sub New()

    End Sub
    Sub New(ByVal TypeName As String, ByVal FctnName As String)
        ' Concatenating with String.Empty turns a Nothing argument into "" so Trim cannot throw; "
        ' Sum " is stored as "Sum".
        mStrName = (String.Empty & FctnName).Trim
        mStrTypeName = TypeName
    End Sub
    Sub New(ByVal FctnName As String, ByVal Params As List(Of String))
        mStrName = (String.Empty & FctnName).Trim
        mStrParamNames = Params
    End Sub

    Public Property FctName() As String
        Get
            Return mStrName
        End Get
        Set(ByVal value As String)
            mStrName = (String.Empty & value).Trim
        End Set
    End Property
    Public Property TypeName() As String
        Get
            Return mStrTypeName
        End Get
        Set(ByVal value As String)
            mStrTypeName = (String.Empty & value).Trim
        End Set
    End Property
    Public Property ParamNames() As List(Of String)
        Get
            Return mStrParamNames
        End Get
        Set(ByVal value As List(Of String))
            mStrParamNames = value
            ' A Nothing assignment is replaced by an empty list, so callers can enumerate without
            ' a null check after using the setter.
            If mStrParamNames Is Nothing Then
                mStrParamNames = New List(Of String)
            End If
        End Set
    End Property

End Class

<Serializable()> _
<QuavitoCodeInfo("Max Beispiel", "2009-11-16", "0.8.2", LastChangeDesc:="DirectLoad für SingleThread-Anwendungen eingefügt.")> _
Public Class QuavitoFctnInfoItem

    'direkt beim Aufruf durch den Framework instanziiertes Objekt
    Private _DataCls As Object

    ''' <summary>
    ''' Attribute data behind the key, version, release window and use flag; the parameterless
    ''' constructor leaves it Nothing, which the guarded getters below turn into fallback values.
    ''' </summary>
    Private _AttrInfo As QuavitoExtFunctionAttribute
    Private _ClsFctInf As QuavitoFctnInfo
    Private _AsmName As AssemblyName
    ''' <summary>
    ''' Expected full type name that the MemberClass setter compares against; it is the fourth
    ''' constructor argument, separate from the type name held in the QuavitoFctnInfo.
    ''' </summary>
    Private _FullQualTypeName As String = String.Empty

    Sub New()

    End Sub
    Sub New(ByVal AttrInfo As QuavitoExtFunctionAttribute, ByVal FctInfo As QuavitoFctnInfo, ByVal AsmblyNme As AssemblyName, ByVal FullQualMbrNme As String)
        _AttrInfo = AttrInfo
        _ClsFctInf = FctInfo
        _AsmName = AsmblyNme
        _FullQualTypeName = FullQualMbrNme
    End Sub

    ''' <summary>
    ''' Als interne Eigenschaft deklariert, da Zugriff auf Member nur gekapselt erfolgen soll
    ''' </summary>
    Friend Property MemberClass() As Object
        Get
            Return _DataCls
        End Get
        Set(ByVal value As Object)
            ' Only an object whose runtime full name equals the stored name is accepted: with
            ' "Ns.Calc" expected, an Ns.Calc instance is kept, while an Ns.Other instance throws
            ' with TypeName1 "Ns.Other" and TypeName2 "Ns.Calc".
            If value.GetType.FullName = _FullQualTypeName Then
                _DataCls = value
            Else
                Throw New QuavitoFctnMgmtTypeExecption("Der MemberClass-Eigenschaft wurde ein falscher Datentyp übergeben!", "QuavitoFctnInfoItem.MemberClass", value.GetType.FullName, _FullQualTypeName)
            End If
        End Set
    End Property
    Public ReadOnly Property AssemblyName() As AssemblyName
        Get
            Try
                Return _AsmName
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    Public ReadOnly Property FunctionKey() As String
        Get
            Try
                ' Same text as toString, which the function dictionary lowercases to form its key;
                ' "" when no attribute is set.
                Return _AttrInfo.ToString
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property
    Public ReadOnly Property Version() As Version
        Get
            Try
                ' The version decides which item wins a key clash in QuavitoFctnInfoDict.Add; an
                ' item without attribute data compares as 0.0.1.
                Return _AttrInfo.FullVersion
            Catch ex As Exception
                Return New Version("0.0.1")
            End Try
        End Get
    End Property
    Public ReadOnly Property Since() As DateTime
        Get
            Try
                ' Since and Until fall back to fixed early and late dates when the attribute is
                ' missing, so callers always get a value.
                Return _AttrInfo.FreeSince
            Catch ex As Exception
                Dim dtm As New DateTime(2000, 1, 1)
                Return dtm
            End Try
        End Get
    End Property
    Public ReadOnly Property [Until]() As DateTime
        Get
            Try
                Return _AttrInfo.FreeUntil
            Catch ex As Exception
                Dim dtm As New DateTime(2100, 12, 31)
                Return dtm
            End Try
        End Get
    End Property
    Public ReadOnly Property IsLaunched() As Boolean
        Get
            Try
                Return _AttrInfo.IsLaunched
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
    Public ReadOnly Property MemberName() As String
        Get
            Try
                Return _ClsFctInf.FctName
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property
    Public ReadOnly Property ParameterNames() As List(Of String)
        Get
            Try
                Return _ClsFctInf.ParamNames
            Catch ex As Exception
                Return New List(Of String)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Unlike the neighbouring getters this one is unguarded and throws when no QuavitoFctnInfo was
    ''' given; the dictionary uses it to create the instance and to build its type@assembly lookup
    ''' key.
    ''' </summary>
    Public ReadOnly Property MbrTypeFullName() As String
        Get
            Return _ClsFctInf.TypeName
        End Get
    End Property

    ''' <summary>
    ''' False when the attribute is missing, so such an item can neither enter a dictionary that
    ''' checks use nor displace an existing entry.
    ''' </summary>
    Public Function IsToUse() As Boolean
        Try
            Return _AttrInfo.IsToUse
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function GetMemberClass() As Object
        Return _DataCls
    End Function
    ''' <summary>
    ''' Creates the instance straight from the given assembly, bypassing the MemberClass type check
    ''' and replacing any earlier instance. True only means no exception occurred:
    ''' Assembly.CreateInstance returns Nothing for an unknown type name, which leaves the field
    ''' Nothing and the call still True.
    ''' </summary>
    Public Function DirectLoad(ByVal Asm As System.Reflection.Assembly) As Boolean
        DirectLoad = True

        Try
            _DataCls = Asm.CreateInstance(MbrTypeFullName)
        Catch ex As Exception
            DirectLoad = False
        End Try

    End Function

    ''' <summary>
    ''' Unguarded: throws when the attribute is missing, which makes QuavitoFctnInfoDict.Add return
    ''' False for that item.
    ''' </summary>
    Public Overrides Function toString() As String
        Return _AttrInfo.toString
    End Function

End Class

<Serializable()> _
<QuavitoCodeInfo("Max Beispiel", "2009-11-23", "0.9.3")> _
Public Class QuavitoFctnInfoDict
    Inherits Dictionary(Of String, QuavitoFctnInfoItem)

    ''' <summary>
    ''' When True, Add takes a new key only if its item is marked for use; replacements of existing
    ''' keys follow the version rules whatever this flag says.
    ''' </summary>
    Private _BooIsToUse As Boolean = True
    Private _ObjLock As New Object
    ''' <summary>
    ''' Shared by all instances so that every Serialize and Deserialize call of this class runs one
    ''' at a time.
    ''' </summary>
    Private Shared _shdObjLock As New Object
    ''' <summary>
    ''' Without a notifier, the Item getter never creates member instances and returns entries as
    ''' stored.
    ''' </summary>
    Private _ThreadNotifier As QuavitoThreadNotifyEventClass
    Private _OwnerThreadName As String = String.Empty


    Sub New()
    End Sub
    ''' <summary>
    ''' Goes through the property so the assignment takes the instance lock.
    ''' </summary>
    Sub New(ByVal ChkIsToUse As Boolean)
        CheckIsToUse = ChkIsToUse
    End Sub
    Sub New(ByVal OwnerThreadName As String)
        _OwnerThreadName = (String.Empty + OwnerThreadName).Trim
    End Sub
    Sub New(ByVal ChkIsToUse As Boolean, ByVal OwnerThreadName As String)
        _OwnerThreadName = (String.Empty + OwnerThreadName).Trim()
        CheckIsToUse = ChkIsToUse
    End Sub
    ''' <summary>
    ''' Needed because Dictionary is ISerializable; only the base dictionary data round-trips, so a
    ''' restored dictionary starts with CheckIsToUse True, no notifier and no owner name.
    ''' </summary>
    Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(Info, Context)
    End Sub


    Public Property CheckIsToUse() As Boolean
        Get
            Return _BooIsToUse
        End Get
        Set(ByVal value As Boolean)
            SyncLock _ObjLock
                _BooIsToUse = value
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when the item was stored. A rejected item, or any exception (e.g. an item
    ''' without attribute data, whose toString throws), yields False and leaves the dictionary
    ''' unchanged.
    ''' </summary>
    Public Overloads Function Add(ByVal Item As QuavitoFctnInfoItem) As Boolean
        SyncLock _ObjLock
            Try
                ' Keys are lowercase so that lookups through the Item property, which lowercases
                ' too, ignore case.
                Dim strItKy As String = Item.ToString.ToLower
                If ContainsKey(strItKy) Then
                    Dim ItmChk As QuavitoFctnInfoItem = MyBase.Item(strItKy)
                    ' Example: stored 1.2 and new 1.3 marked for use, the new one replaces it.
                    ' Stored 1.2 marked for use and new 1.1, nothing changes. Every branch that
                    ' does not replace falls out of the Select, and the function then returns its
                    ' default, False.
                    Select Case ItmChk.Version.CompareTo(Item.Version)
                        Case -1
                            ' ItmChk.Version < Item.Version die neue Version ist höher
                            If Item.IsToUse Then
                                ' wenn die neue auszuführen ist, wechselt das Ausführungs-Vorrecht auf die neu zu aktivierende
                                Remove(strItKy)
                                MyBase.Add(strItKy, Item)
                                Return True
                            End If
                        Case 1
                            ' ItmChk.Version > Item.Version die neue Version ist niedriger
                            If Not ItmChk.IsToUse Then
                                ' wenn die vorhandene (höhere) Version nicht ausgeführt werden soll 
                                ' (bspsw. wegen Since-Until-Einhaltung oder anderem Grund) 
                                If Item.IsToUse Then
                                    ' und die niedrigere auszuführen ist, wird diese übernommen
                                    Remove(strItKy)
                                    MyBase.Add(strItKy, Item)
                                    Return True
                                End If
                            End If
                        Case 0
                            ' die Versionen sind identisch: nur "überschreiben", wenn die vorhandene nicht, die neue aber auszuführen ist
                            If Not ItmChk.IsToUse Then
                                If Item.IsToUse Then
                                    Remove(strItKy)
                                    MyBase.Add(strItKy, Item)
                                    Return True
                                End If
                            End If
                    End Select
                Else
                    ' nicht vorhandene ggf. hinzufügen
                    If _BooIsToUse Then
                        ' wenn nur zu benutzende Items aufgenommen werden sollen, dies vorher prüfen
                        If Item.IsToUse Then
                            ' quasi hinzufügen der neuen FKT
                            MyBase.Add(strItKy, Item)
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        MyBase.Add(strItKy, Item)
                        Return True
                    End If
                End If
            Catch ex As Exception
                Return False
            End Try
        End SyncLock

    End Function
    ''' <summary>
    ''' Throws KeyNotFoundException for an unknown key. When the entry has no instance yet and a
    ''' notifier is set, the getter loads one before returning.
    ''' </summary>
    Public Overloads Property Item(ByVal Key As String) As QuavitoFctnInfoItem
        Get
            SyncLock _ObjLock
                Dim ItmChk As QuavitoFctnInfoItem = MyBase.Item(Key.ToLower)
                If ItmChk.MemberClass Is Nothing Then
                    If Not _ThreadNotifier Is Nothing Then
                        ' The notifier is told which thread asks; an empty owner name is reported
                        ' as a fixed placeholder.
                        If _OwnerThreadName.Length = 0 Then
                            _ThreadNotifier.ThreadName = "Unkonwn"
                        Else
                            _ThreadNotifier.ThreadName = _OwnerThreadName
                        End If
                        ' Identifies every entry backed by the same type in the same assembly, so
                        ' one created instance can be shared among them.
                        Dim ItmPostLoadKey As String = ItmChk.MbrTypeFullName & "@" & ItmChk.AssemblyName.ToString
                        ' Protocol with the notifier: the assembly name goes out as a string, and
                        ' after FireEvent returns True, ObjectOfThread is read back as an
                        ' Assembly. The handler must therefore have replaced it with the loaded
                        ' assembly or with Nothing; a string left there makes the cast throw.
                        _ThreadNotifier.ObjectOfThread = ItmChk.AssemblyName.ToString
                        If _ThreadNotifier.FireEvent Then
                            Dim Asm As System.Reflection.Assembly = CType(_ThreadNotifier.ObjectOfThread, System.Reflection.Assembly)
                            Dim ObjMbr As Object = Nothing
                            ' Assembly.CreateInstance returns Nothing when the type is not found,
                            ' and the entry then stays without an instance.
                            If Not Asm Is Nothing Then ObjMbr = Asm.CreateInstance(ItmChk.MbrTypeFullName)
                            If Not ObjMbr Is Nothing Then
                                ' The setter's type check compares against the item's stored full
                                ' type name, so a mismatch with MbrTypeFullName throws here out of
                                ' the getter.
                                ItmChk.MemberClass = ObjMbr
                                ' Hands the same instance to every other entry with the same
                                ' type@assembly key that has none yet, so the type is created once
                                ' per assembly.
                                For Each ItmSeek As QuavitoFctnInfoItem In Me.Values
                                    If ItmSeek.MbrTypeFullName & "@" & ItmSeek.AssemblyName.ToString = ItmPostLoadKey And ItmSeek.MemberClass Is Nothing Then
                                        ItmSeek.MemberClass = ItmChk.MemberClass
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
                ' Read again so the returned entry is the one now stored under the key.
                Return MyBase.Item(Key.ToLower)
            End SyncLock
        End Get
        Set(ByVal value As QuavitoFctnInfoItem)
            SyncLock _ObjLock
                ' Direct assignment skips the version and use rules of Add.
                MyBase.Item(Key.ToLower) = value
            End SyncLock
        End Set
    End Property
    ''' <summary>
    ''' Calling Add while holding the lock works because SyncLock is re-entrant on the same thread.
    ''' Items Add rejects are skipped silently, so True means only that no exception occurred; a
    ''' Nothing argument gives False.
    ''' </summary>
    Public Function Merge(ByVal InfoCenterToAdd As QuavitoFctnInfoDict) As Boolean
        SyncLock _ObjLock
            Try
                For Each Item As QuavitoFctnInfoItem In InfoCenterToAdd.Values
                    Me.Add(Item)
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Write-only; set it before indexed reads if instances are to be created lazily.
    ''' </summary>
    Public WriteOnly Property ThreadNotifier() As QuavitoThreadNotifyEventClass
        Set(ByVal value As QuavitoThreadNotifyEventClass)
            _ThreadNotifier = value
        End Set
    End Property

    Public Function SerializeMe() As Byte()
        Return Serialize(Me)
    End Function
    Public Function SerializeMe(ByRef IsOk As Boolean) As Byte()
        Return Serialize(Me, IsOk)
    End Function
    ''' <summary>
    ''' Shadows the base member and returns Nothing for any failure, such as corrupt data, a Nothing
    ''' array or a payload of a different type.
    ''' </summary>
    Public Shared Shadows Function Deserialize(ByVal Data As Byte()) As QuavitoFctnInfoDict
        SyncLock _shdObjLock
            Dim SerStream As System.IO.MemoryStream = Nothing
            Dim BinaryFormatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

            Try
                SerStream = New System.IO.MemoryStream(Data)
                BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Return CType(BinaryFormatter.Deserialize(SerStream), QuavitoFctnInfoDict)
            Catch ex As System.Exception
                Return Nothing
            Finally
                If Not SerStream Is Nothing Then
                    SerStream.Close()
                    SerStream.Dispose()
                End If
            End Try
        End SyncLock
    End Function
    Public Shared Shadows Function Serialize(ByVal SerObj As QuavitoFctnInfoDict) As Byte()
        ' The literal passed for the ByRef flag discards the success result; use the two-argument
        ' overload or SerializeMe(IsOk) to learn whether it worked.
        Return Serialize(SerObj, False)
    End Function
    Public Shared Shadows Function Serialize(ByVal SerObj As QuavitoFctnInfoDict, ByRef IsOK As Boolean) As Byte()
        SyncLock _shdObjLock
            Dim SerStream As System.IO.MemoryStream = Nothing
            Dim BinaryFormatter As Runtime.Serialization.Formatters.Binary.BinaryFormatter


            Try
                SerStream = New System.IO.MemoryStream
                BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                BinaryFormatter.Serialize(SerStream, SerObj)
                SerStream.Position = 0
                IsOK = True
                ' Serializes the whole dictionary including each item's attached instance, so an
                ' instance that cannot be serialized makes the call fail.
                Return SerStream.ToArray
            Catch ex As System.Exception
                IsOK = False
                ' Failure yields an empty array rather than Nothing, with IsOK False.
                Return New Byte() {}
            Finally
                If Not SerStream Is Nothing Then
                    SerStream.Close()
                    SerStream.Dispose()
                End If
            End Try
        End SyncLock
    End Function

End Class


<Serializable()> _
<QuavitoCodeInfo("Max Beispiel", "2009-11-24", "0.1.0")> _
Public Class QuavitoDtaTransfObjInfoItem

    Private _AssemblyNme As AssemblyName
    Private _MbrTypeName As String
    Private _MbrAttr As QuavitoDataTransferObjectAttribute

    Sub New()

    End Sub
    Sub New(ByVal MemberTypeName As String, ByVal MemberAttribut As QuavitoDataTransferObjectAttribute, ByVal AsmName As AssemblyName)
        ' Concatenation turns Nothing into "" before Trim; the parameterless constructor leaves
        ' the name Nothing, and Add then fails on it.
        _MbrTypeName = (String.Empty + MemberTypeName).Trim
        _AssemblyNme = AsmName
        _MbrAttr = MemberAttribut
    End Sub

    Public ReadOnly Property MemberTypeFullName() As String
        Get
            Return _MbrTypeName
        End Get
    End Property
    Public ReadOnly Property MemberVersion() As System.Version
        Get
            ' Throws when no attribute was given; QuavitoDtaTransfObjInfoDict.Add turns that into
            ' False.
            Return _MbrAttr.Version
        End Get
    End Property
    Public ReadOnly Property AssemblyName() As AssemblyName
        Get
            Return _AssemblyNme
        End Get
    End Property


End Class

<Serializable()> _
<QuavitoCodeInfo("Max Beispiel", "2009-11-23", "0.9.3")> _
Public Class QuavitoDtaTransfObjInfoDict
    Inherits Dictionary(Of String, QuavitoDtaTransfObjInfoItem)

    Private _ObjLock As New Object
    Private Shared _shdObjLock As New Object

    Sub New()

    End Sub
    Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(Info, Context)
    End Sub


    ''' <summary>
    ''' Keyed by lowercased type full name. A known key is replaced only by a strictly higher
    ''' version, e.g. 2.0 replaces 1.5, while 1.5 over 2.0 or an equal version is ignored. There is
    ''' no use check here.
    ''' </summary>
    Public Overloads Function Add(ByVal Item As QuavitoDtaTransfObjInfoItem) As Boolean
        SyncLock _ObjLock
            Try
                Dim strItKy As String = Item.MemberTypeFullName.ToLower
                If ContainsKey(strItKy) Then
                    Dim ItmChk As QuavitoDtaTransfObjInfoItem = MyBase.Item(strItKy)
                    ' The empty branches for higher and equal stored versions fall out of the
                    ' Select, and the function then returns its default, False.
                    Select Case ItmChk.MemberVersion.CompareTo(Item.MemberVersion)
                        Case -1
                            Remove(strItKy)
                            MyBase.Add(strItKy, Item)
                            Return True
                        Case 1
                        Case 0

                    End Select
                Else

                    MyBase.Add(strItKy, Item)
                    Return True
                End If


            Catch ex As Exception
                Return False
            End Try
        End SyncLock
    End Function
    Public Overloads Property Item(ByVal Key As String) As QuavitoDtaTransfObjInfoItem
        Get
            SyncLock _ObjLock
                Try
                    ' Unlike the function dictionary, an unknown key gives Nothing instead of an
                    ' exception.
                    Return MyBase.Item(Key.ToLower)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Get
        Set(ByVal value As QuavitoDtaTransfObjInfoItem)
            SyncLock _ObjLock
                ' Stores under the lowercased key without the version rule of Add.
                MyBase.Item(Key.ToLower) = value
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as the function dictionary's Merge: re-entrant lock, rejected items skipped,
    ''' True unless an exception occurs.
    ''' </summary>
    Public Function Merge(ByVal InfoCenterToAdd As QuavitoDtaTransfObjInfoDict) As Boolean
        SyncLock _ObjLock
            Try
                For Each Item As QuavitoDtaTransfObjInfoItem In InfoCenterToAdd.Values
                    Me.Add(Item)
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End SyncLock
    End Function

    Public Function SerializeMe() As Byte()
        Return Serialize(Me)
    End Function
    Public Function SerializeMe(ByRef IsOk As Boolean) As Byte()
        Return Serialize(Me, IsOk)
    End Function
    ''' <summary>
    ''' Same contract as the function dictionary's version: Nothing on any failure, serialized by
    ''' one lock shared across all instances.
    ''' </summary>
    Public Shared Shadows Function Deserialize(ByVal Data As Byte()) As QuavitoDtaTransfObjInfoDict
        SyncLock _shdObjLock
            Dim SerStream As System.IO.MemoryStream = Nothing
            Dim BinaryFormatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

            Try
                SerStream = New System.IO.MemoryStream(Data)
                BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Return CType(BinaryFormatter.Deserialize(SerStream), QuavitoDtaTransfObjInfoDict)
            Catch ex As System.Exception
                Return Nothing
            Finally
                If Not SerStream Is Nothing Then
                    SerStream.Close()
                    SerStream.Dispose()
                End If
            End Try
        End SyncLock
    End Function
    Public Shared Shadows Function Serialize(ByVal SerObj As QuavitoDtaTransfObjInfoDict) As Byte()
        Return Serialize(SerObj, False)
    End Function
    ''' <summary>
    ''' Empty array and IsOK False on failure; the one-argument overload discards the flag.
    ''' </summary>
    Public Shared Shadows Function Serialize(ByVal SerObj As QuavitoDtaTransfObjInfoDict, ByRef IsOK As Boolean) As Byte()
        SyncLock _shdObjLock
            Dim SerStream As System.IO.MemoryStream = Nothing
            Dim BinaryFormatter As Runtime.Serialization.Formatters.Binary.BinaryFormatter


            Try
                SerStream = New System.IO.MemoryStream
                BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                BinaryFormatter.Serialize(SerStream, SerObj)
                SerStream.Position = 0
                IsOK = True
                Return SerStream.ToArray
            Catch ex As System.Exception
                IsOK = False
                Return New Byte() {}
            Finally
                If Not SerStream Is Nothing Then
                    SerStream.Close()
                    SerStream.Dispose()
                End If
            End Try
        End SyncLock
    End Function

End Class
