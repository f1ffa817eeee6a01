' Holds a person id, an internal flag, an account item and an account mode, and declares three
' events that share one handler type.
Option Strict On
Imports System
Imports System.Windows
Imports Weltenor.Common.DataAcc.DataTransportClasses.General
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement

Public Class ucFhrAbrModeSel
    Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld


#Region " Das ist schon mal das Ziel!"

    Private _PersID As Integer

    Private _IsInternal As Boolean
    Private _Abr As QuavitoAccountItemExt01
    ''' <summary>
    ''' Starts at NoAction, the enum's first member and so also its zero default.
    ''' </summary>
    Private _AccntMode As QuavitoFhrAbrMode = QuavitoFhrAbrMode.NoAction

#End Region

#Region " Events raisen"

#Region " QuavitoCtrlEvent "
    ''' <summary>
    ''' Bound to IQuavitoGuiBaseMemberOld; removing it or changing its handler type breaks that
    ''' interface implementation.
    ''' </summary>
    Public Event QuavitoCtrlEvent As Weltenor.Common.Gui.TmxGuiCommonEventHandlerOld Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld.TmxCtrlEvent
#End Region

#Region " public Event QuavitoSelectionChanged "
    ''' <summary>
    ''' Uses the same handler type as QuavitoCtrlEvent but belongs to no interface, so subscribers
    ''' need a reference of this class type.
    ''' </summary>
    Public Event QuavitoSelectionChanged As Weltenor.Common.Gui.TmxGuiCommonEventHandlerOld
#End Region

#Region " QuavitoAccntToEdit "
    Public Event QuavitoAccntToEdit As Weltenor.Common.Gui.TmxGuiCommonEventHandlerOld
#End Region

#End Region

#Region " Eigene Aufzählungsstruktur für die Betriebsarten"
    ''' <summary>
    ''' Friend limits the enum to this assembly, so no public member of this class can take or
    ''' return these modes.
    ''' </summary>
    Friend Enum QuavitoFhrAbrMode
        NoAction
        AccntNewShifts
        EditLastAccnt
        PrintAccnt
    End Enum
#End Region

End Class
