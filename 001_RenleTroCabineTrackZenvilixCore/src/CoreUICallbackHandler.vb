''' <summary>
''' Receives the duplex service's callbacks and re-raises each one unchanged as a Shared event, so
''' listeners attach to the class rather than to the handler instance placed in an InstanceContext.
''' </summary>
Public Class CoreUICallbackHandler
    Implements ICoreUIServiceEvents

#Region " Service Status Changed"

    Public Shared Event ServiceStateChangedEvent As ServiceStateChangedDelegate

    Public Sub ServiceStateChanged(DBStatus As ServiceStatus) Implements ICoreUIServiceEvents.ServiceStateChanged
        RaiseEvent ServiceStateChangedEvent(DBStatus)
    End Sub

    Public Shared Event StationEvent As StationChangedDelegate

    Public Sub StationChanged(EventType As StationEventType, StnInfo As StationInfo) Implements ICoreUIServiceEvents.StationChanged
        RaiseEvent StationEvent(EventType, StnInfo)
    End Sub

#End Region

End Class
