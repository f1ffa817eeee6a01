Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ObleZa.Common.Server.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Dex001() As String
            Get
                Return ResourceManager.GetString("Dex001", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex002() As String
            Get
                Return ResourceManager.GetString("Dex002", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex003() As String
            Get
                Return ResourceManager.GetString("Dex003", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex010() As String
            Get
                Return ResourceManager.GetString("Dex010", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex100() As String
            Get
                Return ResourceManager.GetString("Dex100", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex101() As String
            Get
                Return ResourceManager.GetString("Dex101", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex102() As String
            Get
                Return ResourceManager.GetString("Dex102", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex103() As String
            Get
                Return ResourceManager.GetString("Dex103", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex105() As String
            Get
                Return ResourceManager.GetString("Dex105", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex106() As String
            Get
                Return ResourceManager.GetString("Dex106", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex107() As String
            Get
                Return ResourceManager.GetString("Dex107", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex108() As String
            Get
                Return ResourceManager.GetString("Dex108", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex109() As String
            Get
                Return ResourceManager.GetString("Dex109", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex110() As String
            Get
                Return ResourceManager.GetString("Dex110", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex111() As String
            Get
                Return ResourceManager.GetString("Dex111", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex112() As String
            Get
                Return ResourceManager.GetString("Dex112", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex113() As String
            Get
                Return ResourceManager.GetString("Dex113", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex200() As String
            Get
                Return ResourceManager.GetString("Dex200", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex201() As String
            Get
                Return ResourceManager.GetString("Dex201", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex202() As String
            Get
                Return ResourceManager.GetString("Dex202", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex203() As String
            Get
                Return ResourceManager.GetString("Dex203", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex204() As String
            Get
                Return ResourceManager.GetString("Dex204", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex205() As String
            Get
                Return ResourceManager.GetString("Dex205", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex206() As String
            Get
                Return ResourceManager.GetString("Dex206", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex210() As String
            Get
                Return ResourceManager.GetString("Dex210", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex220() As String
            Get
                Return ResourceManager.GetString("Dex220", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex230() As String
            Get
                Return ResourceManager.GetString("Dex230", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex231() As String
            Get
                Return ResourceManager.GetString("Dex231", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex300() As String
            Get
                Return ResourceManager.GetString("Dex300", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex301() As String
            Get
                Return ResourceManager.GetString("Dex301", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex302() As String
            Get
                Return ResourceManager.GetString("Dex302", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex303() As String
            Get
                Return ResourceManager.GetString("Dex303", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex304() As String
            Get
                Return ResourceManager.GetString("Dex304", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex305() As String
            Get
                Return ResourceManager.GetString("Dex305", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex306() As String
            Get
                Return ResourceManager.GetString("Dex306", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex307() As String
            Get
                Return ResourceManager.GetString("Dex307", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex308() As String
            Get
                Return ResourceManager.GetString("Dex308", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex309() As String
            Get
                Return ResourceManager.GetString("Dex309", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex310() As String
            Get
                Return ResourceManager.GetString("Dex310", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex311() As String
            Get
                Return ResourceManager.GetString("Dex311", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex400() As String
            Get
                Return ResourceManager.GetString("Dex400", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex401() As String
            Get
                Return ResourceManager.GetString("Dex401", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex402() As String
            Get
                Return ResourceManager.GetString("Dex402", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex403() As String
            Get
                Return ResourceManager.GetString("Dex403", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex404() As String
            Get
                Return ResourceManager.GetString("Dex404", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex405() As String
            Get
                Return ResourceManager.GetString("Dex405", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex406() As String
            Get
                Return ResourceManager.GetString("Dex406", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex407() As String
            Get
                Return ResourceManager.GetString("Dex407", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dex501() As String
            Get
                Return ResourceManager.GetString("Dex501", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2200() As String
            Get
                Return ResourceManager.GetString("Dx2200", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2201() As String
            Get
                Return ResourceManager.GetString("Dx2201", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2202() As String
            Get
                Return ResourceManager.GetString("Dx2202", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2203() As String
            Get
                Return ResourceManager.GetString("Dx2203", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2210() As String
            Get
                Return ResourceManager.GetString("Dx2210", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2211() As String
            Get
                Return ResourceManager.GetString("Dx2211", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2212() As String
            Get
                Return ResourceManager.GetString("Dx2212", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2213() As String
            Get
                Return ResourceManager.GetString("Dx2213", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2219() As String
            Get
                Return ResourceManager.GetString("Dx2219", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2230() As String
            Get
                Return ResourceManager.GetString("Dx2230", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2231() As String
            Get
                Return ResourceManager.GetString("Dx2231", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2232() As String
            Get
                Return ResourceManager.GetString("Dx2232", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2233() As String
            Get
                Return ResourceManager.GetString("Dx2233", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2299() As String
            Get
                Return ResourceManager.GetString("Dx2299", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2400() As String
            Get
                Return ResourceManager.GetString("Dx2400", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2401() As String
            Get
                Return ResourceManager.GetString("Dx2401", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2402() As String
            Get
                Return ResourceManager.GetString("Dx2402", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2403() As String
            Get
                Return ResourceManager.GetString("Dx2403", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2404() As String
            Get
                Return ResourceManager.GetString("Dx2404", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2405() As String
            Get
                Return ResourceManager.GetString("Dx2405", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2406() As String
            Get
                Return ResourceManager.GetString("Dx2406", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2410() As String
            Get
                Return ResourceManager.GetString("Dx2410", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2411() As String
            Get
                Return ResourceManager.GetString("Dx2411", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2412() As String
            Get
                Return ResourceManager.GetString("Dx2412", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2413() As String
            Get
                Return ResourceManager.GetString("Dx2413", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2414() As String
            Get
                Return ResourceManager.GetString("Dx2414", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2415() As String
            Get
                Return ResourceManager.GetString("Dx2415", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2416() As String
            Get
                Return ResourceManager.GetString("Dx2416", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2417() As String
            Get
                Return ResourceManager.GetString("Dx2417", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2418() As String
            Get
                Return ResourceManager.GetString("Dx2418", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2419() As String
            Get
                Return ResourceManager.GetString("Dx2419", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2420() As String
            Get
                Return ResourceManager.GetString("Dx2420", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2500() As String
            Get
                Return ResourceManager.GetString("Dx2500", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2501() As String
            Get
                Return ResourceManager.GetString("Dx2501", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2502() As String
            Get
                Return ResourceManager.GetString("Dx2502", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2503() As String
            Get
                Return ResourceManager.GetString("Dx2503", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dx2550() As String
            Get
                Return ResourceManager.GetString("Dx2550", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http100() As String
            Get
                Return ResourceManager.GetString("Http100", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http101() As String
            Get
                Return ResourceManager.GetString("Http101", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http200() As String
            Get
                Return ResourceManager.GetString("Http200", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property http201() As String
            Get
                Return ResourceManager.GetString("http201", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http202() As String
            Get
                Return ResourceManager.GetString("Http202", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http203() As String
            Get
                Return ResourceManager.GetString("Http203", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http204() As String
            Get
                Return ResourceManager.GetString("Http204", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http205() As String
            Get
                Return ResourceManager.GetString("Http205", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http206() As String
            Get
                Return ResourceManager.GetString("Http206", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http300() As String
            Get
                Return ResourceManager.GetString("Http300", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http301() As String
            Get
                Return ResourceManager.GetString("Http301", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http302() As String
            Get
                Return ResourceManager.GetString("Http302", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http303() As String
            Get
                Return ResourceManager.GetString("Http303", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http304() As String
            Get
                Return ResourceManager.GetString("Http304", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http305() As String
            Get
                Return ResourceManager.GetString("Http305", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http307() As String
            Get
                Return ResourceManager.GetString("Http307", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http400() As String
            Get
                Return ResourceManager.GetString("Http400", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http401() As String
            Get
                Return ResourceManager.GetString("Http401", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http402() As String
            Get
                Return ResourceManager.GetString("Http402", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http403() As String
            Get
                Return ResourceManager.GetString("Http403", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http404() As String
            Get
                Return ResourceManager.GetString("Http404", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http405() As String
            Get
                Return ResourceManager.GetString("Http405", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http406() As String
            Get
                Return ResourceManager.GetString("Http406", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http407() As String
            Get
                Return ResourceManager.GetString("Http407", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http408() As String
            Get
                Return ResourceManager.GetString("Http408", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http409() As String
            Get
                Return ResourceManager.GetString("Http409", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http410() As String
            Get
                Return ResourceManager.GetString("Http410", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http411() As String
            Get
                Return ResourceManager.GetString("Http411", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http412() As String
            Get
                Return ResourceManager.GetString("Http412", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http413() As String
            Get
                Return ResourceManager.GetString("Http413", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http414() As String
            Get
                Return ResourceManager.GetString("Http414", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http415() As String
            Get
                Return ResourceManager.GetString("Http415", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http416() As String
            Get
                Return ResourceManager.GetString("Http416", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http417() As String
            Get
                Return ResourceManager.GetString("Http417", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http500() As String
            Get
                Return ResourceManager.GetString("Http500", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http501() As String
            Get
                Return ResourceManager.GetString("Http501", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http502() As String
            Get
                Return ResourceManager.GetString("Http502", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http503() As String
            Get
                Return ResourceManager.GetString("Http503", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http504() As String
            Get
                Return ResourceManager.GetString("Http504", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Http505() As String
            Get
                Return ResourceManager.GetString("Http505", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Meth0() As String
            Get
                Return ResourceManager.GetString("Meth0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Meth1() As String
            Get
                Return ResourceManager.GetString("Meth1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Meth2() As String
            Get
                Return ResourceManager.GetString("Meth2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Meth3() As String
            Get
                Return ResourceManager.GetString("Meth3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Meth4() As String
            Get
                Return ResourceManager.GetString("Meth4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Meth5() As String
            Get
                Return ResourceManager.GetString("Meth5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Meth6() As String
            Get
                Return ResourceManager.GetString("Meth6", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Meth7() As String
            Get
                Return ResourceManager.GetString("Meth7", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Meth8() As String
            Get
                Return ResourceManager.GetString("Meth8", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
