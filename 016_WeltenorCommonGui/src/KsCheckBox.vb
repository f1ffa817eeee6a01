Namespace Global.ObleZa.Common.Controls.Flags

    ''' <summary>
    ''' Check box of the ObleZa controls (namespace Flags), as the rights panel's ClearMask clears it.
    ''' </summary>
    Public Class KsCheckBox
        Inherits System.Windows.Forms.CheckBox
    End Class

End Namespace
