Namespace JSON.Milavio
    ''' <summary> Antwort-Objekt </summary>
    ''' <remarks></remarks>
    Public Class TmxJsStResp
        Implements ObleZa.Common.Json.IKsJsnItem, ITmxSemtrJSobj
        ''' <summary> Eigentliches Info-Objekt </summary>
        ''' <remarks></remarks>
        Private _MyValue As ITmxSemtrJSobj
        ''' <summary> Wird vom Konstruktor gesetzt und vom CmdType abgefragt.
        ''' Ist das Objekt leer, wird mit dem Typ des Info-Objektes
        ''' gearbeitet </summary>
        ''' <remarks></remarks>
        Private _Cmd As String = String.Empty
        ''' <summary> Soll der Text "Rsp" als "Cmd"-Ersatz 
        ''' mit ausgegeben werden? </summary>
        ''' <remarks></remarks>
        Private _AddAsObj As Boolean = True
        ''' <summary> Erwartete(r) Kommandotyp(en) </summary>
        ''' <remarks></remarks>
        Private _ExpCmdTyp As String

        ''' <summary> ItemInfoValue </summary>
        ''' <remarks></remarks>
        Public Sub New()
            MyBase.New()

        End Sub

        ''' <summary> AddAsVal = DataAddAsVal beim Export Listexport ohne {Val}
        ''' ExpCmdType = Erwartete(r) Kommandotyp(en) </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal xAddAsVal As Boolean, ByVal xExpCmdTyp As String)
            MyBase.New()
            AddAsObj = xAddAsVal
            ExpCmdTyp = xExpCmdTyp
        End Sub

        ''' <summary> BefehlsTyp </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal xValue As ITmxSemtrJSobj)
            MyBase.New()
            Me._MyValue = xValue
        End Sub

        ''' <summary> BefehlsTyp </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal xValue As ObleZa.Common.Json.IKsJsnConvert)
            Me.New()
            ' Die Zuweisung klappt nur, wenn der Datentyp passt...
            If TypeOf xValue Is ITmxSemtrJSobj Then
                Me._MyValue = DirectCast(xValue, ITmxSemtrJSobj)
            End If
        End Sub

        ''' <summary> BefehlsTyp
        ''' AddAsVal = Beim Export Listexport ohne {Val} </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal xValue As ITmxSemtrJSobj, ByVal xAddAsVal As Boolean)
            MyBase.New()
            Me._MyValue = xValue
            AddAsObj = xAddAsVal
        End Sub

        ''' <summary> BefehlsTyp
        ''' AddAsVal = Beim Export Listexport ohne {Val} </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal xValue As ObleZa.Common.Json.IKsJsnConvert, ByVal xAddAsVal As Boolean)
            Me.New()
            AddAsObj = xAddAsVal
            ' Die Zuweisung klappt nur, wenn der Datentyp passt...
            If TypeOf xValue Is ITmxSemtrJSobj Then
                Me._MyValue = DirectCast(xValue, ITmxSemtrJSobj)
            End If
        End Sub

        ''' <summary> JsoItemInfo-Objekt </summary>
        ''' <remarks></remarks>
        Public Property MyValue() As ITmxSemtrJSobj
            Get
                Return Me._MyValue
            End Get
            Set(ByVal value As ITmxSemtrJSobj)
                Me._MyValue = value
            End Set
        End Property

        ''' <summary> Die Werte aus dem Text-Objekt abrufen (Deserialisieren) </summary>
        ''' <param name="JsnText">Json-Text</param>
        ''' <returns>TRUE bei Erfolg</returns>
        ''' <remarks></remarks>
        Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.FromJsonText
            Try
                Dim mObj As New ObleZa.Common.Json.KsJsnObject
                If mObj.FromJson(JsnText) Then Return Me.SetItemDataFromJsnObj(mObj)
                Return False
            Catch ex As Exception
                ' Do NOT handle exception here
                Return False
            End Try
        End Function

        ''' <summary> Die Werte aus dem Json-Objekt in die Item-Objekte
        ''' einpflegen </summary>
        ''' <param name="JsnObj">KsJsnObject-Objekt</param>
        ''' <returns>bei Erfolg TRUE</returns>
        ''' <remarks></remarks>
        Public Function SetItemDataFromJsnObj(ByVal JsnObj As ObleZa.Common.Json.IKsJsnConvert) _
                As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetItemDataFromJsnObj
            Try
                Dim KsJsn As ObleZa.Common.Json.KsJsnObject = CType(JsnObj, ObleZa.Common.Json.KsJsnObject)
                Dim JsHdl As New Weltenor.Common.JSON.TmxJsonObjHandler
                ' ------------ Variablen ------------
                Dim ExpKey As String = String.Empty
                ' -----------------------------------

                ' Und raus
                Return True
            Catch ex As Exception
                ' Do NOT handle exception here
                Return False
            End Try
        End Function

        ''' <summary> Die Werte der Item-Objekte in das JsnObjekt-Objekt
        ''' einpflegen </summary>
        ''' <param name="JsnObj">KsJsnObject-Objekt</param>
        ''' <returns>bei Erfolg TRUE</returns>
        ''' <remarks></remarks>
        Public Function SetJsnObjFromItemData(ByRef JsnObj As ObleZa.Common.Json.IKsJsnConvert) _
                As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetJsnObjFromItemData

        End Function

        ''' <summary> Die gefüllten Objektdaten als Text bereitstellen (Serialisieren) </summary>
        ''' <returns>bei Erfolg TRUE</returns>
        ''' <remarks></remarks>
        Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.ToJsonText

        End Function

        ''' <summary> Als Objekt hinzufügen? </summary>
        ''' <remarks></remarks>
        Public Property AddAsObj() As Boolean
            Get
                Return Me._AddAsObj
            End Get
            Set(ByVal value As Boolean)
                Me._AddAsObj = value
            End Set
        End Property

        ''' <summary> ObjektCommand </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property CmdType() As String
            Get
                Return Me._Cmd
            End Get
        End Property

        ''' <summary> Erwartete(r) Kommandotyp(en) </summary>
        ''' <remarks></remarks>
        Public WriteOnly Property ExpCmdTyp() As String
            Set(ByVal value As String)
                Me._ExpCmdTyp = (String.Concat(String.Empty, value)).Trim
            End Set
        End Property
    End Class
End Namespace
