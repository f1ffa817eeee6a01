Option Strict On
Option Explicit On

' The part of the resource module that 017's controls use (message lights, check marks, folder
' icon, side-bar logo). The module itself is built from Resources.Designer.vb beside this file;
' 017's copy of it stays out of the build.
Namespace My.Resources

    Partial Friend Module Resources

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

        Friend ReadOnly Property check_sel_en() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("check_sel_en", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property check_unsel_en() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("check_unsel_en", resourceCulture)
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

    End Module
End Namespace
