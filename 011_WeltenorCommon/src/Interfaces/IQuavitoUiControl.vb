Option Explicit On
Option Strict On

Imports System.Windows.Forms

Namespace Interfaces
    Public Interface IQuavitoUiControl
        ''' <summary>Event methode für Aufgaben des UserControls an das aufrufende Main.</summary>
        Event QuavitoMainEvent As QuavitoUiCtrlMainEventHandler

        ''' <summary>Event methode für Aufgaben des UserControls an den Parent des UserControls.</summary>
        Event QuavitoParentRefresh As QuavitoUiCtrlRefeshEventHandler

        ''' <summary>Property für den Austausch eines TreeNode.</summary>
        Property UcNode() As TreeNode

        ''' <summary>Property für den Austausch des TreeNode-Parent des UserControls.</summary>
        Property UcParentNode() As TreeNode

        ''' <summary>
        '''   Property für den Austausch eines Listen-Eintrags (falls das Objekt vorher aus einer Liste kam).
        '''   Mit diesem Eintrag kann später die Liste einfacher wieder aktualisiert werden.
        ''' </summary>
        Property ListEntry() As Object

        ''' <summary>
        '''   Property für ein Objekt, das als Datenträger genommen wird, um Daten anderer Form in das UserControl zu bringen.
        ''' </summary>
        Property UcDataObject() As Object

        ''' <summary>Read-only-Property, das angibt, ob Daten im UserControl nach deren Setzung geändert wurden.</summary>
        ReadOnly Property DataHasChanged() As Boolean

        ''' <summary>
        '''   Read-only-Property, das angibt, ob das UserControl die Property DataHasChanged unterstützt.
        '''   Wird diese Property mit true quittiert, dürfen die anderen nur TRUE melden, wenn auch wirklich Daten
        '''   eingetragen wurden.
        ''' </summary>
        ReadOnly Property SupportDataHasChangedProperty() As Boolean

        ''' <summary>Holt Daten im UserControl ab.</summary>
        ''' <param name="IsOk">TRUE-> Daten konnten geholt werden.</param>
        ''' <returns>Objekt mit Daten.</returns>
        Function GetData(ByRef IsOk As Boolean) As Object

        ''' <summary>Setzt die Daten im UserControl.</summary>
        ''' <param name="Data">Objekt mit Daten.</param>
        ''' <returns>TRUE-> Daten konnten gesetzt werden.</returns>
        Function SetData(ByRef Data As Object) As Boolean

        ''' <summary>Akualisiert das UCDataObject mit den Daten im UserControl.</summary>
        ''' <param name="SetData">TRUE-> wenn UCDataObject als Parameter akzeptiert wird, werden dessen Daten gesetzt</param>
        ''' <returns>TRUE-> Daten konnten geholt/gesetzt werden (je nach SetData).</returns>
        Function AcuatalizeUCDataObject(ByVal SetData As Boolean) As Boolean

        ''' <summary>Löst eine Aktion im UserControl aus.</summary>
        ''' <param name="Action">Flag mit der Aktion.</param>
        ''' <returns>TRUE-> Aktion wurde ausgeführt.</returns>
        Function CauseAction(ByVal Action As QuavitoUiCtrlActions) As Boolean

        ''' <summary>Löst eine Aktion im UserControl aus.</summary>
        ''' <param name="Action">String mit der Aktion.</param>
        ''' <returns>TRUE-> Aktion wurde ausgeführt.</returns>
        Function CauseAction(ByVal Action As String) As Boolean

    End Interface
End Namespace
