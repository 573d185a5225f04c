' Declares three delegate types whose parameters match the three one-way callback operations.
Imports System

Public Delegate Sub RFIDTagReadDelegate(TagInfo As RFIDTagReadInfo)
Public Delegate Sub StationChangedDelegate(EventType As StationEventType, StnInfo As StationInfo)
Public Delegate Sub ServiceStateChangedDelegate(Status As ServiceStatus)
