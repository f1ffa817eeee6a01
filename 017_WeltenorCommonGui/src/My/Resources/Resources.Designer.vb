Option Strict On
Option Explicit On


Namespace My.Resources
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '<summary>
        '  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Weltenor.Common.Gui.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '<summary>
        '  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property AMPgelb() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AMPgelb", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AMPgruen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AMPgruen", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AMPorange() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AMPorange", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AMProt() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AMProt", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ARZgelb() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ARZgelb", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ARZgruen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ARZgruen", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ARZorange() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ARZorange", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ARZrot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ARZrot", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property check_sel_Dis() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("check_sel_Dis", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property check_sel_en() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("check_sel_en", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property check_unsel_dis() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("check_unsel_dis", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property check_unsel_en() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("check_unsel_en", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Checked_trns() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Checked_trns", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FolderExport() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FolderExport", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_seite() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("logo_seite", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property radio_btn_selected() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("radio_btn_selected", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property radio_btn_unselected() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("radio_btn_unselected", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property weltenor_logo1075x333px_png() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("weltenor_logo1075x333px_png", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property quavitoHELP() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("quavitoHELP", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Unchecked_trns() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Unchecked_trns", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
