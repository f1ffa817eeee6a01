#Region "Imports"

Imports Weltenor.Common.DataContracts
Imports Weltenor.Common.Exceptions
Imports Weltenor.Common.Tools.Misc
Imports Weltenor.Common.Threading
Imports System.Reflection

#End Region

''' <summary>
''' Class managing the one or more assemblies containing functions or dataobjects
''' </summary>
<QuavitoCodeInfo("Jan Beispiel", "2009-11-23", "0.8.0")> _
Partial Public Class QuavitoFctnInfoCenter
    Inherits QuavitoThreadWrapperBase

#Region "Variables"


    Private _Assembly As System.Reflection.Assembly
    Private _AssemblyListFile As String
    Private _RefreshMbrIntervall As Integer
    Private _RefreshAsmIntervall As Integer
    Private _BaseInterv As Integer

    Private _Assemblies As New Dictionary(Of String, Assembly)

    Private _LastAsmRefresh As DateTime
    Private _LastMbrRefresh As DateTime

    Private _FunctionInfos As New QuavitoFctnInfoDict
    Private _DataTransferInfos As New QuavitoDtaTransfObjInfoDict

    Private _StopThread As Boolean

    Private _ThrowExceptions As Boolean = False
#End Region ' variables

#Region "Constructors"

    ''' <summary>
    ''' Constructor just with name of assembly list file and a reference to the root assembly
    ''' </summary>
    ''' <param name="ExtraThread">Flag if run in own thread or not.</param>
    ''' <param name="ThreadName">Name of own thread</param>
    ''' <param name="RootAsm">Root assembly</param>
    ''' <param name="AsmListFile">Name of assembly list file, may null string, file may not exists. </param>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-18", "0.7.0")> _
    Public Sub New(ByVal ExtraThread As Boolean, _
                   ByVal ThreadName As String, _
                   ByVal RootAsm As Assembly, _
                   ByVal AsmListFile As String)

        MyBase.new(ExtraThread, ThreadName)


        ' Concatenating with String.Empty turns Nothing into an empty string, so Trim cannot
        ' fail. GetFiles treats the empty name as "no list file".
        _AssemblyListFile = (String.Empty + AsmListFile).Trim()
        _Assembly = RootAsm

    End Sub


    ''' <summary>
    ''' Constructor with assembly list file and method refresh interval
    ''' </summary>
    ''' <param name="ExtraThread">Flag if run in own thread or not.</param>
    ''' <param name="ThreadName">Name of own thread</param>
    ''' <param name="RootAsm">Root assembly</param>
    ''' <param name="AsmListFile">Name of assembly list file, may null string, file may not exists. </param>
    ''' <param name="MbrRefrInterv">Intervall for refreshing methods</param>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-18", "0.7.0")> _
    Public Sub New(ByVal ExtraThread As Boolean, _
                   ByVal ThreadName As String, _
                   ByVal RootAsm As Assembly, _
                   ByVal AsmListFile As String, _
                   ByVal MbrRefrInterv As Integer)

        MyBase.new(ExtraThread, ThreadName)

        _AssemblyListFile = (String.Empty + AsmListFile).Trim()
        _Assembly = RootAsm
        MethodRefreshInterval = MbrRefrInterv

    End Sub

    ''' <summary>
    ''' Constructor with assembly list file, method refresh interval and assembly refresh interval
    ''' </summary>
    ''' <param name="ExtraThread">Flag if run in own thread or not.</param>
    ''' <param name="ThreadName">Name of own thread</param>
    ''' <param name="RootAsm">Root assembly</param>
    ''' <param name="AsmListFile">Name of assembly list file, may null string, file may not exists. </param>
    ''' <param name="MbrRefrInterv">Intervall for refreshing methods</param>
    ''' <param name="AsmRefrInterv">Interval for refreshing assemblies</param>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-18", "0.7.0")> _
    Public Sub New(ByVal ExtraThread As Boolean, _
                   ByVal ThreadName As String, _
                   ByVal RootAsm As Assembly, _
                   ByVal AsmListFile As String, _
                   ByVal MbrRefrInterv As Integer, _
                   ByVal AsmRefrInterv As Integer)

        MyBase.new(ExtraThread, ThreadName)

        _AssemblyListFile = (String.Empty + AsmListFile).Trim()
        _Assembly = RootAsm
        MethodRefreshInterval = MbrRefrInterv
        AssemblyRefreshInterval = AsmRefrInterv
    End Sub

#End Region ' constructors 

#Region "Properties"
    ''' <summary>
    ''' Returing the assembly to the given name. If name not exist returning nnull reference.
    ''' </summary>
    ''' <param name="Name">Name of the assembly to get</param>
    ''' <value>The name of the assembly to get.</value>
    ''' <returns>The assembly to the given name or null on error.</returns>
    ''' <remarks>No errorhandling.</remarks>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-18", "0.7.0")> _
    Default Public ReadOnly Property GetAssemblyByName(ByVal Name As String) As Assembly
        Get
            ' A missing or Nothing name makes the dictionary throw, and that is turned into
            ' Nothing. The lock waits for a running RefillAssemblies, so a lookup never sees
            ' the cache half rebuilt.
            SyncLock _Assemblies
                Try
                    Return _Assemblies(Name)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Get
    End Property


    ''' <summary>
    ''' Returning the number of assemblies gathered
    ''' </summary>
    ''' <returns>Number of assemblies</returns>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-18", "0.7.0")> _
    Public ReadOnly Property AssemblyCount() As Integer
        Get
            SyncLock _Assemblies
                Try
                    Return _Assemblies.Count
                Catch ex As Exception
                    Return 0
                End Try
            End SyncLock

        End Get
    End Property

    ''' <summary>
    ''' Intervall for refreshing assembly list.
    ''' </summary>
    ''' <value>Rercification after how many secondes if an update is required.</value>
    ''' <returns>Current value</returns>
    ''' <remarks>Minimum Intervall is 60 s, maximal value is a day. 0 means no refresh. 
    ''' If a value less than zero or greater than a day
    ''' is specified, it wil be reset to the minimal or maximal value.</remarks>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-18", "0.7.0")> _
    Public Property AssemblyRefreshInterval() As Integer
        Get
            Return _RefreshAsmIntervall
        End Get
        Set(ByVal value As Integer)
            ' Values below 1 become 0, which disables assembly refresh, and 1 to 58 are raised
            ' to 60. The cap of 84600 keeps the millisecond product in DoWork within Integer.
            If value < 59 Then
                If value < 1 Then
                    value = 0
                Else
                    value = 60
                End If
            ElseIf value > 84600 Then
                value = 84600
            End If

            _RefreshAsmIntervall = value

        End Set
    End Property

    ''' <summary>
    ''' Intervall for refreshing list of methods fetched.
    ''' </summary>
    ''' <value>Rercification after how many secondes if an update is required.</value>
    ''' <returns>Current value.</returns>
    ''' <remarks>Minimum Intervall is 1 s, maximal value is a day. 0 means no refresh. 
    ''' If a value less than zero or greater than a day is speeified, it wil be reset 
    ''' to the minimal or maximal value.</remarks>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-18", "0.7.0")> _
    Public Property MethodRefreshInterval() As Integer
        Get
            Return _RefreshMbrIntervall
        End Get
        Set(ByVal value As Integer)
            ' Values below 1 become 0, which disables method refresh. Values above 84600 are
            ' capped so the millisecond product in DoWork stays within Integer.
            If value < 1 Then
                If value < 1 Then
                    value = 0
                Else
                    value = 60
                End If
            ElseIf value > 84600 Then
                value = 84600
            End If

            _RefreshMbrIntervall = value
        End Set
    End Property

#End Region ' properties

#Region "public methods"

    ''' <summary>
    ''' Method returning the list of all funtions
    ''' </summary>
    ''' <param name="IsOk">Reference paramter returning if all fine or not. All fine (True) is returned, if there was no error and
    ''' at least one function item if fount.</param>
    ''' <returns>List of all function infos or empty array.</returns>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-23", "0.8.0")> _
    Public Function GetFctInfoTempl(ByRef IsOk As Boolean) As Byte()
        SyncLock _FunctionInfos
            Return _FunctionInfos.SerializeMe(IsOk)
        End SyncLock
    End Function

    ''' <summary>
    ''' Returning a deep copy of a member, type may be function or data transfer object.
    ''' </summary>
    ''' <param name="MemberString">Full qualified name of requested member</param>
    ''' <returns>New instance of requested member or a byte of size 0 if constructing failed.</returns>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-23", "0.8.0")> _
    Public Function GetNewInstOfMbrDeepCopy(ByVal MemberString As String) As Byte()
        SyncLock _Assemblies
            Dim MbrFct As IO.MemoryStream = Nothing

            Try
                ' MemberString has the form "TypeFullName@AssemblyName" and is split at the
                ' first "@". The assembly part must equal the key used in RefillAssemblies,
                ' which is the full display name. Without "@", IndexOf returns -1 and
                ' Substring throws, which gives the empty array.
                Dim MbrPosSel As Integer = MemberString.IndexOf("@")
                Dim MbrTypeName As String = MemberString.Substring(0, MbrPosSel)
                Dim MbrAsmName As String = MemberString.Substring(MbrPosSel + 1, MemberString.Length - (MbrPosSel + 1))

                Dim MbrInst As Object = _Assemblies(MbrAsmName).CreateInstance(MbrTypeName)
                ' The created type must be serializable for BinaryFormatter, otherwise the
                ' catch returns an empty array. Callers can only detect failure by a Length of
                ' 0.
                Dim BF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter

                MbrFct = New IO.MemoryStream
                BF.Serialize(MbrFct, MbrInst)
                MbrFct.Position = 0
                Return MbrFct.ToArray()

            Catch ex As Exception
                Return (New Byte() {})
            Finally
                If Not MbrFct Is Nothing Then
                    MbrFct.Close()
                    MbrFct.Dispose()
                End If
            End Try
        End SyncLock

    End Function

    ''' <summary>
    ''' Returning a new instance of a member, type may be function or data transfer object.
    ''' </summary>
    ''' <param name="MemberString">Full qualified name of requested member</param>
    ''' <returns>New instance of requested member or a null reference in error case.</returns>
    ''' <remarks>Be aware on using a function instance: its works, but has it sense?</remarks>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-18", "0.7.0")> _
    Public Function GetNewInstanceOfMember(ByVal MemberString As String) As Object
        SyncLock _Assemblies
            Try
                ' This uses the same "TypeFullName@AssemblyName" format as
                ' GetNewInstOfMbrDeepCopy. A missing "@", a Nothing string or an unknown
                ' assembly name all end in Nothing.
                Dim MbrPosSel As Integer = MemberString.IndexOf("@")
                Dim MbrTypeName As String = MemberString.Substring(0, MbrPosSel)
                Dim MbrAsmName As String = MemberString.Substring(MbrPosSel + 1, MemberString.Length - (MbrPosSel + 1))

                Return _Assemblies(MbrAsmName).CreateInstance(MbrTypeName)

            Catch ex As Exception
                Return Nothing
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Returning a new instance of a DateTransfer object.
    ''' </summary>
    ''' <param name="DtaTransObjFullName">Fulle name of the requested data transfer object</param>
    ''' <returns>New instance of the object or a null pointer in error case.</returns>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-25", "0.1.0")> _
    Public Function GetNewInstanceOfDataTransfer(ByVal DtaTransObjFullName As String) As Object
        SyncLock _Assemblies
            Dim DtaObjInfo As QuavitoDtaTransfObjInfoItem

            Try
                ' The lookup key is the full type name, so the type must have been found by
                ' the last RefillDataTransfObj. The assembly key comes from the stored
                ' AssemblyName.
                SyncLock _DataTransferInfos
                    DtaObjInfo = _DataTransferInfos(DtaTransObjFullName)
                End SyncLock
                If DtaObjInfo Is Nothing Then
                    Return Nothing
                Else
                    Return _Assemblies(DtaObjInfo.AssemblyName.ToString()).CreateInstance(DtaObjInfo.MemberTypeFullName)
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End SyncLock
    End Function
#End Region ' public methods

#Region "overriden methods"
    ''' <summary>
    ''' Override of base class
    ''' </summary>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-18", "0.7.0")> _
    Public Overrides Sub [Stop]()
        ' Setting the flag ends the loop at its next check. A thread that is currently
        ' sleeping is also interrupted. ThreadState is a flags value, so the bit test also
        ' matches WaitSleepJoin combined with other states.
        _StopThread = True

        If (ThreadState And System.Threading.ThreadState.WaitSleepJoin) = System.Threading.ThreadState.WaitSleepJoin Then
            ThreadInterupt()
        End If
    End Sub

    ''' <summary>
    ''' Override of base class with extended parameters.
    ''' </summary>
    ''' <param name="WithExceptions">Flag if errors are thrown as exceptions.</param>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-18", "0.7.0")> _
    Public Overloads Sub Start(ByVal WithExceptions As Boolean)
        ' This must be set before MyBase.Start, because the worker reads it from its first
        ' pass on.
        _ThrowExceptions = WithExceptions
        ' Only a thread not yet started drops an earlier Stop; a running worker keeps it.
        If (ThreadState And System.Threading.ThreadState.Unstarted) = System.Threading.ThreadState.Unstarted Then _StopThread = False

        MyBase.Start()
    End Sub

    ''' <summary>
    ''' Override of base class
    ''' </summary>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-25", "0.8.4")> _
    Protected Overrides Sub DoWork()
        ' Sets the sleep period to half the shorter enabled interval, in milliseconds. A
        ' method interval of 30 s with an assembly interval of 600 s gives 15000 ms. A method
        ' interval of 0 with an assembly interval of 300 s gives 150000 ms. Both setters cap
        ' at 84600, so the products stay inside Integer range.
        If (_RefreshAsmIntervall * 1000) > (_RefreshMbrIntervall * 1000) Then
            If _RefreshMbrIntervall > 0 Then
                _BaseInterv = (_RefreshMbrIntervall * 1000) \ 2
            Else
                _BaseInterv = (_RefreshAsmIntervall * 1000) \ 2
            End If
        Else
            If _RefreshAsmIntervall > 0 Then
                _BaseInterv = (_RefreshAsmIntervall * 1000) \ 2
            Else
                _BaseInterv = (_RefreshMbrIntervall * 1000) \ 2
            End If
        End If
        ' If both intervals are zero the sleep would be zero, so one second is used instead.
        If _BaseInterv = 0 Then _BaseInterv = 1000

        Try
            ' Without an own thread, each DoWork call runs exactly one pass. The flag is
            ' cleared first so that an earlier pass does not suppress this one.
            If Not IsExtraThread Then
                _StopThread = False
            End If

            Do While Not _StopThread
                If _RefreshAsmIntervall > 0 Then
                    ' _LastAsmRefresh starts at DateTime.MinValue, so the first pass with an
                    ' enabled interval always refreshes. The loop only wakes every
                    ' _BaseInterv, so a refresh can come up to half the shorter interval late.
                    ' With a 30 s method interval, for example, it runs between 30 and 45 s
                    ' after the last one.
                    If ((Now.Subtract(_LastAsmRefresh)).TotalMilliseconds > _RefreshAsmIntervall * 1000) Then
                        ' Order matters here: data transfer objects and methods are read from
                        ' _Assemblies, so that cache must be rebuilt first. RefillMethods also
                        ' resets _LastMbrRefresh, so the method check below normally skips in
                        ' the same pass.
                        RefillAssemblies()
                        RefillDataTransfObj()
                        RefillMethods()
                    End If
                End If

                If _RefreshMbrIntervall > 0 Then
                    If ((Now.Subtract(_LastMbrRefresh)).TotalMilliseconds > _RefreshMbrIntervall * 1000) Then
                        RefillMethods()
                    End If
                End If

                If IsExtraThread Then
                    ThreadSleep(_BaseInterv)
                Else
                    _StopThread = True
                End If
            Loop

        Catch ex As System.Threading.ThreadInterruptedException

        Catch ex As Exception
            ' Any exception reaching here ends the loop for good. It leaves the worker only
            ' when _ThrowExceptions is set and is dropped otherwise. An interrupt sent by Stop
            ' ends the loop without any error.
            If _ThrowExceptions Then
                Throw New QuavitoBaseFctnException("Unerwarteter Fehler in der Thread-Worker-Routine", _
                                               "QuavitoFctInfoCenter.DoWork", ex)
            End If
        End Try
    End Sub

#End Region ' overriden methods

#Region "private methods"

    ''' <summary>
    ''' Recomposing internal assembly cache.
    ''' All assemblies, which are member of the framework are marked by the special
    ''' assembly attribute "QuavitoIsFctAssembly".
    ''' </summary>
    ''' <remarks>Recomposing assembly list must always bee called VOR recomposing the list of functions or the list of data
    ''' transfer objects.</remarks>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-18", "0.7.0")> _
    Private Sub RefillAssemblies()


        SyncLock _Assemblies
            Dim LstFiles As String()
            ' The lock is held for the whole rebuild, so lookups and instance creation wait
            ' instead of seeing a partly filled cache.
            _Assemblies.Clear()

            '----- General internal assembilies
            For Each ItmAsmName As AssemblyName In _Assembly.GetReferencedAssemblies()
                Dim ActAsm As Assembly
                Try
                    ActAsm = Assembly.Load(ItmAsmName)

                    Try
                        ' Only assemblies carrying QuavitoIsFctAssemblyAttribute are kept.
                        ' Dictionary.Add throws ArgumentException on a duplicate name, and
                        ' that is swallowed, so the first assembly with a given name wins.
                        If ActAsm.GetCustomAttributes(GetType(QuavitoIsFctAssemblyAttribute), True).Length > 0 Then
                            _Assemblies.Add(ItmAsmName.ToString(), ActAsm)
                        End If
                    Catch ex As ArgumentException
                        'already in List
                    Catch ex As Exception
                        If _ThrowExceptions Then
                            Throw New QuavitoFctnMgmtCheckAttributException("Fehler beim Lesen des ""Obverio.Common.QuavitoIsFctAssembly""-Attributes der Assembly """ & ItmAsmName.ToString & """", _
                                                                        "QuavitoFctInfoCenter.RefillAssemblies", _
                                                                        ex)
                        End If
                    End Try

                Catch ex As QuavitoFctnMgmtCheckAttributException
                    Throw
                Catch ex As Exception
                    ' With _ThrowExceptions set, the first failing assembly aborts the
                    ' rebuild. _Assemblies is then left partly filled and _LastAsmRefresh
                    ' unchanged, so the next due pass retries.
                    If _ThrowExceptions Then
                        Throw New QuavitoFctnMgmtAssemblyLoadException("Fehler beim Laden der Assembly """ & ItmAsmName.ToString & """", _
                                                                   "QuavitoFctInfoCenter.RefillAssemblies", _
                                                                   ex)
                    End If
                End Try
            Next ' Assembly basis

            '-----External additional assembilies
            LstFiles = GetFiles(_AssemblyListFile)

            For Each ItmFile As String In LstFiles
                Dim ActAsm As Assembly
                Try
                    ' Assembly.LoadFile needs an absolute path. A blank or unresolved line
                    ' from the list file fails here and is skipped, or thrown when
                    ' _ThrowExceptions is set.
                    ActAsm = Assembly.LoadFile(ItmFile)

                    Try
                        If ActAsm.GetCustomAttributes(GetType(QuavitoIsFctAssemblyAttribute), True).Length > 0 Then
                            _Assemblies.Add(ActAsm.GetName().ToString(), ActAsm)
                        End If

                    Catch ex As ArgumentException
                        'already in List
                    Catch ex As Exception
                        If _ThrowExceptions Then
                            Throw New QuavitoFctnMgmtCheckAttributException("Fehler beim Lesen des ""Obverio.Common.QuavitoIsFctAssembly""-Attributes der Assembly """ & ItmFile & """ von der Assembly-List. List-Datei: """ & _AssemblyListFile & """", _
                                                                    "QuavitoFctInfoCenter.RefillAssemblies", _
                                                                    ex)
                        End If
                    End Try

                Catch ex As QuavitoFctnMgmtCheckAttributException
                    Throw
                Catch ex As Exception
                    If _ThrowExceptions Then
                        Throw New QuavitoFctnMgmtAssemblyLoadException("Fehler beim Laden der Assembly """ & ItmFile & """ von der Assembly-List. List-Datei: """ & _AssemblyListFile & """", _
                                                                   "QuavitoFctInfoCenter.RefillAssemblies", _
                                                                   ex)
                    End If
                End Try
            Next

            _LastAsmRefresh = Now
        End SyncLock

    End Sub

    ''' <summary>
    ''' Recomposing the list of functions. Only methods marked by the QuavitoExtFunction attribute
    ''' whose IsToUse is set are listed.
    ''' </summary>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-18", "0.7.0")> _
    Private Sub RefillMethods()
        ' Holding this lock for the whole rebuild keeps GetFctInfoTempl from serializing a
        ' half-filled list.
        SyncLock _FunctionInfos
            _FunctionInfos.Clear()

            For Each ItmAsm As Assembly In _Assemblies.Values

                For Each ItmType As Type In ItmAsm.GetExportedTypes()
                    ' GetMethods returns public methods, inherited instance methods included.
                    ' A marked base method is therefore listed again under each exported
                    ' derived type.
                    For Each ItmMethod As MethodInfo In ItmType.GetMethods()
                        Try
                            Dim TmpAttr() = ItmMethod.GetCustomAttributes(GetType(QuavitoExtFunctionAttribute), True)

                            If TmpAttr.Length > 0 Then
                                ' Only the first matching attribute is used, and methods whose
                                ' attribute has IsToUse cleared are left out.
                                Dim TmpFctAttribute As QuavitoExtFunctionAttribute = DirectCast(TmpAttr(0), QuavitoExtFunctionAttribute)

                                If TmpFctAttribute.IsToUse Then
                                    Dim MyTmpInfo As New QuavitoFctnInfo(ItmType.FullName, ItmMethod.Name)
                                    ' Parameter names are stored in declaration order.
                                    For Each ItmPar As ParameterInfo In ItmMethod.GetParameters()
                                        MyTmpInfo.ParamNames.Add(ItmPar.Name)
                                    Next
                                    _FunctionInfos.Add(New QuavitoFctnInfoItem(TmpFctAttribute, MyTmpInfo, ItmAsm.GetName(), ItmType.FullName))
                                End If

                            End If

                        Catch ex As Exception
                            If _ThrowExceptions Then
                                Throw New QuavitoFctnMgmtCheckAttributException("Fehler beim Lesen des ""Weltenor.Common.QuavitoExtFunctionAttribute""-Attributes" & _
                                                                            " der Methode """ & ItmMethod.Name & """ aus dem Typen """ & ItmType.FullName() & """", _
                                                                            "QuavitoFctInfoCenter.RefillMethods", _
                                                                            ex)
                            End If
                        End Try
                    Next
                Next
            Next

            _LastMbrRefresh = Now
        End SyncLock

    End Sub

    ''' <summary>
    ''' Refill internal list of data transfer objects
    ''' </summary>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-24", "0.1.0")> _
    Private Sub RefillDataTransfObj()
        SyncLock _DataTransferInfos
            _DataTransferInfos.Clear()

            For Each ItmAsm As Assembly In _Assemblies.Values

                ' Only public types are searched, and only the first data transfer attribute
                ' of a type is stored.
                For Each ItmType As Type In ItmAsm.GetExportedTypes()
                    Dim CstOneAttribut() = ItmType.GetCustomAttributes(GetType(QuavitoDataTransferObjectAttribute), True)

                    If CstOneAttribut.Length > 0 Then
                        Try
                            _DataTransferInfos.Add(New QuavitoDtaTransfObjInfoItem(ItmType.FullName(), DirectCast(CstOneAttribut(0), QuavitoDataTransferObjectAttribute), ItmAsm.GetName))
                        Catch ex As Exception
                            If _ThrowExceptions Then
                                Throw New QuavitoFctnMgmtCheckAttributException("Fehler beim Lesen des ""Weltenor.Common.QuavitoDataTransferObjectAttribute""-Attributes" & _
                                                                            " des Types """ & ItmType.FullName() & """", _
                                                                            "QuavitoFctInfoCenter.RefillMethods", _
                                                                            ex)
                            End If
                        End Try
                    End If
                Next
            Next

            _LastAsmRefresh = Now
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returning a list of files, which are contained within the specified file content
    ''' </summary>
    ''' <param name="FileName">Name of file containing list of other files.</param>
    ''' <returns>Array of string, each of them could be name of a file. 
    ''' Relative path names (.\ and ..\..\ constructs) are translated to absulte names. 
    ''' In error case an array of length == 0.</returns>
    ''' <remarks>No error messages in error case.</remarks>
    <QuavitoCodeInfo("Jan Beispiel", "2009-11-18", "0.7.0")> _
    Private Function GetFiles(ByVal FileName As String) As String()
        ' An empty name means no list file was given, so no assemblies are added from a list.
        If FileName.Length = 0 Then
            Return {}
        End If


        Dim LstReader As IO.StreamReader = Nothing

        Try
            Dim LstCount As Integer = 0
            ' The file is read twice: the first pass counts the lines to size the array and
            ' the second fills it. Every line, blank ones included, becomes one entry.
            LstReader = New IO.StreamReader(FileName)

            Do While Not LstReader.EndOfStream
                LstCount += 1
                LstReader.ReadLine()
            Loop

            If LstCount = 0 Then
                Return {}
            End If

            LstReader.Close()
            LstReader = New IO.StreamReader(FileName)

            Dim LstRet(LstCount - 1) As String

            LstCount = 0
            Do While Not LstReader.EndOfStream
                LstRet(LstCount) = LstReader.ReadLine()
                LstRet(LstCount) = QuavitoTools.GetAbsolutePath(LstRet(LstCount), _Assembly)
                LstCount += 1
            Loop

            Return LstRet

        Catch ex As Exception
            ' Any read error, including a missing file, yields an empty array, so list-file
            ' problems are never reported.
            Return {}
        Finally
            If Not LstReader Is Nothing Then
                LstReader.Close()
                LstReader.Dispose()
            End If
        End Try

    End Function

#End Region ' private methods
End Class


''' <summary>
''' Delivers inforamtions about the file copy progress
''' </summary>
Public Class QuavitoFileCopyProgressEventArgs
    Inherits EventArgs

#Region "variables"
    Private _Progress As Integer
    Private _MaxVal As Integer
    Private _Abbort As Boolean
#End Region ' variables

#Region "Constructors"
    ''' <summary>
    ''' Constructor initlizing with new values
    ''' </summary>
    ''' <param name="Progress">the actual progress</param>
    ''' <param name="MaxVal">the max value</param>
    Public Sub New(ByVal Progress As Integer, _
                   ByVal MaxVal As Integer)

        _Progress = Progress
        _MaxVal = MaxVal

        ' Progress is clamped down to MaxVal only in this constructor. No lower bound is
        ' applied, so negative values pass through.
        If _Progress > _MaxVal Then
            _Progress = _MaxVal
        End If
    End Sub
    ''' <summary>
    ''' Constructor initlizing with new values
    ''' </summary>
    ''' <param name="Progress">the actual progress</param>
    Public Sub New(ByVal Progress As Integer)
        ' Here MaxVal stays 0 and Progress is not clamped, so Progress may exceed MaxVal.
        _Progress = Progress
    End Sub
#End Region ' constructors

#Region "Porperties"
    ''' <summary>
    ''' Returning the actual progress.
    ''' </summary>
    ''' <value>A value between 0 and max value.</value>
    ''' <returns>Actual progress</returns>
    Public ReadOnly Property Progress() As Integer
        Get
            Return _Progress
        End Get
    End Property
    ''' <summary>
    ''' Returning the total progress
    ''' </summary>
    ''' <value>A value between 0 and max value.</value>
    ''' <returns>Total progress</returns>
    Public ReadOnly Property MaxVal() As Integer
        Get
            Return _MaxVal
        End Get
    End Property
    ''' <summary>
    ''' Property for controling the abbording of copy process
    ''' </summary>
    ''' <value>Possible values true or false</value>
    ''' <returns>Actual state of the property</returns>
    Public Property Abbort() As Boolean
        Get
            Return _Abbort
        End Get
        Set(ByVal value As Boolean)
            ' This is the only writable member, so an event handler can change it after the
            ' arguments are created.
            _Abbort = value
        End Set
    End Property
#End Region ' properties

End Class
