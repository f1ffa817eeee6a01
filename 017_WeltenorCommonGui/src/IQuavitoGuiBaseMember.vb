#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary

#End Region

''' <summary>
''' Base interface to all quavito-Gui classes
''' </summary>
Public Interface IQuavitoGuiBaseMember

#Region "Events"

#Region "QuavitoCtrlEvent"

    ''' <summary>
    ''' Event for Common Quavito command framework
    ''' </summary>
    Event QuavitoCtrlEvent As QuavitoGuiCommonEventHandler

#End Region

#End Region

End Interface
