' Enumerates the kinds of station change passed to the StationChanged callback.
Imports System

Public Enum StationEventType

    Added = 0
    ConnectionStatusChanged = 1
    Modified = 2
    Removed = 3
    StatusChanged = 4
    ErrorStateChanged = 5

End Enum
