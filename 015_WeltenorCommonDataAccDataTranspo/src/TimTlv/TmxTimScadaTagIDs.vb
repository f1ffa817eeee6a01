Namespace TimTlv

    ''' <summary> TLV tag IDs of the items that the vehicle lists hold. </summary>
    Public NotInheritable Class TmxTimScadaTagIDs
        ''' <summary> tag of a <see cref="Licences.TmxVehicleItem">TmxVehicleItem</see> (its TmxHandleTlv tag) </summary>
        Public Const cTagID_VehicleItem As Integer = 201984
    End Class

End Namespace
