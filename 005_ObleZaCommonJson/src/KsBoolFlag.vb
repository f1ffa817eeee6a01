''' <summary>
''' <para>Definiert einen Boolean-Wert durch den er seinen Wert nur entweder ändern</para>
''' <para>oder nicht ändern kann, nicht aber das in die andere Richtung verwendet</para>
''' <para>werden kann.</para>
''' </summary>
''' <remarks>
''' <para>Anwendungsbeispiel: Ein Ereignis meldet eine Statusänderung kann aber</para>
''' <para>diese Statusänderung erst ignorieren wenn es diese feststellt. Wurde das</para>
''' <para>Änderungsrecht in Hinsicht auf "True" eingeschränkt kann es keine verzögerte</para>
''' <para>Statusänderung (von True auf False) mehr berichten. Wiederum hindert ihn</para>
''' <para>nichts daran unmittelbar einen Wert zu prüfen und diesen gegebenenfalls</para>
''' <para>sofort und ohne Möglichkeit des Blockens zu ändern.</para>
''' </remarks>
Public Structure KsBoolFlag

    ''' <summary>
    ''' A flag made with New() starts as False, with TriggerTrue set to False.
    ''' </summary>
    Public Sub New(ByVal InitVal As Boolean)
        _BoolVal = InitVal
    End Sub

    Private _BoolVal As Boolean

    ''' <summary>
    ''' This is a public field, so the allowed direction can be switched at any time. Because
    ''' this is a structure, every copy carries its own flag.
    ''' </summary>
    Public TriggerTrue As Boolean

    Public Property BoolVal() As Boolean
        Get
            Return _BoolVal
        End Get
        Set(ByVal value As Boolean)
            ' With TriggerTrue set, only True is accepted, so once the flag is True it stays
            ' True. Without it, only False is accepted. Any other assignment is silently
            ' ignored.
            If TriggerTrue Then
                If value Then _BoolVal = True
            Else
                If Not value Then _BoolVal = False
            End If
        End Set
    End Property

End Structure
