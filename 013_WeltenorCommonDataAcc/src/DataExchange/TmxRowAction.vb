Imports Weltenor.Common.Interfaces

Namespace DataExchange

    ''' <summary>
    ''' Zählt die Aktionen auf, durch die Datensätze verfügbar gemacht werden, welches in die Datenbank eingetragen werden soll
    ''' </summary>
    <Serializable()> _
    <TmxCodeInfo("Max Mustermann", "2009-11-14", "1.0.0")> _
    Public Enum TmxRowAction

        ''' <summary>
        ''' Values are implicit and start at 0, so None is the default. The enum is serializable, so
        ''' inserting or reordering members changes the meaning of stored or transmitted values.
        ''' </summary>
        None

        Edit

        Delete

        ''' <summary>
        ''' Sperrt einen Datensatz für diese Benutzer,
        ''' bis dess Session ein "Unlock" erfolgt
        ''' </summary>
        ''' <remarks></remarks>
        Lock

        ''' <summary>
        ''' Gibt einen Datensatz wieder zur allgemeinen Verarbeitung frei
        ''' </summary>
        ''' <remarks></remarks>
        Unlock

        ''' <summary>
        ''' Der Datensatz ist dieser Session für die Bearbeitung reserviert,
        ''' und kann nicht von anderen Sessions zur Bearbeitung oder Löschung gesperrt werden
        ''' </summary>
        ''' <remarks></remarks>
        Reservate


        ''' <summary>
        ''' Dieser Datensatz ist nicht mehr reserviert
        ''' </summary>
        ''' <remarks></remarks>
        ReservateClr

        ''' <summary>
        ''' Dieser Datensatz ist neu und wird in der Datenbank angelegt
        ''' </summary>
        Add

        ' the names the callers (015, 019) give these actions
        AppendNewInDb = Add
        Update = Edit
        Modified = Edit
        UpdateValuesInDb = Edit
        UnSpecified = None
        New_Data = Add
        To_be_deleted = Delete

    End Enum

End Namespace
