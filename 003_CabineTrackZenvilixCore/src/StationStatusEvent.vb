''' <summary>
''' A station's status moving from OldStatus to NewStatus, with what changed.
''' </summary>
Public Class StationStatusEvent
    Public ReadOnly StnMaster As StationMaster
    Public ReadOnly OldStatus As New StationStatus
    Public ReadOnly NewStatus As New StationStatus

    ''' <summary>Both statuses are copied, so later changes to the originals do not show here.</summary>
    Public Sub New(StnMaster As StationMaster, OldStatus As StationStatus, NewStatus As StationStatus)
        Me.StnMaster = StnMaster
        Me.OldStatus.Copy(OldStatus)
        Me.NewStatus.Copy(NewStatus)
    End Sub

    Public ReadOnly Property IsEnabledChanged As Boolean
        Get
            Return OldStatus.IsEnabled <> NewStatus.IsEnabled
        End Get
    End Property

    Public ReadOnly Property IsRunningChanged As Boolean
        Get
            Return OldStatus.IsRunning <> NewStatus.IsRunning
        End Get
    End Property

    Public ReadOnly Property IsOnLineChanged As Boolean
        Get
            Return OldStatus.IsOnLine <> NewStatus.IsOnLine
        End Get
    End Property

    Public ReadOnly Property AnyStateChanges As Boolean
        Get
            Return IsEnabledChanged OrElse IsRunningChanged OrElse IsOnLineChanged
        End Get
    End Property
End Class
