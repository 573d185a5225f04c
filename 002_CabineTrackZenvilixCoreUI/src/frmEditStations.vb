' Lets the user manage station records in a list view: view, edit, add, delete and reorder them.
' On load, stations from DBManager are laid out in the order saved in
' App.Configuration.StationViewOrder, and any stations not named there are appended. Edits,
' additions and deletions go to the database first, and the list row changes only if that call
' succeeds. Moving rows only reorders the list. The new order is written back to the configuration
' when the form closes. After closing, the caller reads two flags to learn whether the database or
' the view order changed.
Imports RenleTro.CabineTrack.Zenvilix.Core

Public Class frmEditStations

    ''' <summary>
    ''' Set when an edit, add or delete has been accepted by DBManager; reset on each load.
    ''' </summary>
    Private m_bStnConfigChanged As Boolean
    ''' <summary>
    ''' Set only by SetViewOrder, which runs from OnFormClosed, so it holds its final value only
    ''' after the form has closed.
    ''' </summary>
    Private m_bStnViewOrderChanged As Boolean

    ''' <summary>
    ''' Pointer position from the last MouseUp over the list, used by the DoubleClick handler.
    ''' </summary>
    Private m_iMouseX As Integer
    Private m_iMouseY As Integer

    Public ReadOnly Property StnConfigChanged As Boolean
        Get
            Return m_bStnConfigChanged
        End Get
    End Property

    Public ReadOnly Property StnViewOrderChanged As Boolean
        Get
            Return m_bStnViewOrderChanged
        End Get
    End Property

    Public ReadOnly Property AnyChange As Boolean
        Get
            Return m_bStnConfigChanged Or m_bStnViewOrderChanged
        End Get
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Both flags are cleared before the list is filled, so each time the form is shown it
        ' reports only its own changes.
        m_bStnConfigChanged = False
        m_bStnViewOrderChanged = False
        GetStnList()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' The view order is saved here, after the form has closed, so every reorder made while it
        ' was open is captured in one comparison against the configuration.
        SetViewOrder()
    End Sub

#Region "Control Events"

    Private Sub lvwStations_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvwStations.SelectedIndexChanged
        ValidateUI()
    End Sub

    Private Sub lvwStations_MouseUp(sender As Object, e As MouseEventArgs) Handles lvwStations.MouseUp
        ' DoubleClick passes plain EventArgs with no coordinates, so the position of the preceding
        ' MouseUp is kept for the hit test.
        m_iMouseX = e.X
        m_iMouseY = e.Y
    End Sub

    Private Sub lvwStations_DoubleClick(sender As Object, e As EventArgs) Handles lvwStations.DoubleClick
        If (lvwStations.HitTest(m_iMouseX, m_iMouseY) IsNot Nothing) Then
            EditStation()
        End If
    End Sub

    Private Sub lvwStations_KeyDown(sender As Object, e As KeyEventArgs) Handles lvwStations.KeyDown
        Select Case e.KeyCode

            Case Keys.Enter
                EditStation()
                ' Suppressing the key press keeps the list view from also handling Enter after the
                ' edit dialog has returned.
                e.SuppressKeyPress = True
                Return

            Case Keys.Insert
                NewStation()
                Return

            Case Keys.Delete
                DeleteStation()
                Return

            Case Keys.Up
                If (e.Modifiers And Keys.Shift) = 0 Then
                    ' Exit on up arrow without shift, so the list view will select the item above.
                    Return
                End If

                MoveStationUp()
                ' Shift+Up reorders the row instead of moving the selection, so the default arrow
                ' handling is suppressed.
                e.SuppressKeyPress = True
                Return

            Case Keys.Down
                If (e.Modifiers And Keys.Shift) = 0 Then
                    ' Exit on down arrow without shift, so the list view will select the item below.
                    Return
                End If

                MoveStationDown()
                e.SuppressKeyPress = True
                Return

        End Select

    End Sub

    Private Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click
        EditStation()
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        NewStation()
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        DeleteStation()
    End Sub

    Private Sub btnMoveUp_Click(sender As Object, e As EventArgs) Handles btnMoveUp.Click
        MoveStationUp()
    End Sub

    Private Sub btnMoveDown_Click(sender As Object, e As EventArgs) Handles btnMoveDown.Click
        MoveStationDown()
    End Sub

#End Region

#Region "Context Menu Events"

    ''' <summary>
    ''' Mirrors the button rules in ValidateUI, so the menu and the buttons offer the same actions.
    ''' The menu's enable item is always hidden.
    ''' </summary>
    Private Sub mnuStationGrid_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles mnuStationGrid.Opening
        Dim bStnSelected = (lvwStations.SelectedItems.Count > 0)
        cmiEdit.Enabled = btnEdit.Enabled
        cmiNew.Enabled = True
        cmiDelete.Enabled = bStnSelected
        cmiEnabled.Enabled = bStnSelected
        cmiEnabled.Visible = False

        If (bStnSelected) Then
            Dim iCurrentSelection As Integer = lvwStations.SelectedItems(0).Index
            cmiMoveUp.Enabled = iCurrentSelection > 0
            ' Only one selected item is considered. With 3 rows and row 2 selected, Move Down is
            ' disabled because 2 is not less than 2.
            cmiMoveDown.Enabled = iCurrentSelection < lvwStations.Items.Count - 1
        Else
            cmiMoveUp.Enabled = False
            cmiMoveDown.Enabled = False
        End If
    End Sub

    Private Sub cmiEdit_Click(sender As Object, e As EventArgs) Handles cmiEdit.Click
        EditStation()
    End Sub

    Private Sub cmiNew_Click(sender As Object, e As EventArgs) Handles cmiNew.Click
        NewStation()
    End Sub

    Private Sub cmiDelete_Click(sender As Object, e As EventArgs) Handles cmiDelete.Click
        DeleteStation()
    End Sub

    Private Sub cmiMoveUp_Click(sender As Object, e As EventArgs) Handles cmiMoveUp.Click
        MoveStationUp()
    End Sub

    Private Sub cmiMoveDown_Click(sender As Object, e As EventArgs) Handles cmiMoveDown.Click
        MoveStationDown()
    End Sub

#End Region

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub GetStnList()
        Dim vStationList As List(Of StationMaster) = DBManager.GetStationList
        ' The saved order is a comma-separated list of station names. Empty entries, such as those
        ' from ",," or an empty setting, are dropped.
        Dim vStnViewOrder As List(Of String) = New List(Of String)(App.Configuration.StationViewOrder.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries))

        ' Add items in the correct order.
        For Each sStnName In vStnViewOrder
            ' The inner loop leaves with Exit For straight after Remove, so the list is not
            ' enumerated again once it has changed. Each saved name places at most one station,
            ' and names with no matching station are skipped.
            For Each stnTemp In vStationList
                If (stnTemp.Name = sStnName) Then
                    ' Remove so we don't add it again later.
                    vStationList.Remove(stnTemp)
                    lvwStations.Items.Add(CreateListViewItem(stnTemp))
                    ' Go to the next station.
                    Exit For
                End If
            Next
        Next

        ' Add whatever else is left.
        For Each stnExtra In vStationList
            lvwStations.Items.Add(CreateListViewItem(stnExtra))
        Next

        ValidateUI()
    End Sub

    Private Function CreateListViewItem(stnConfig As StationMaster) As ListViewItem
        ' Subitem columns are name, description, IP address and station type. The Tag holds the
        ' StationMaster, which DeleteStation and SetViewOrder read back.
        Return New ListViewItem(New String() {stnConfig.Name, stnConfig.Description, stnConfig.IPAddress, stnConfig.StationType}) With {.Tag = stnConfig}
    End Function

    ''' <summary>
    ''' Recomputes which buttons are enabled from the current selection. It is called after every
    ''' change that can alter the selection or the number of rows.
    ''' </summary>
    Private Sub ValidateUI()

        Dim bStnSelected As Boolean = lvwStations.SelectedItems.Count > 0

        btnEdit.Enabled = bStnSelected
        btnNew.Enabled = True
        btnDelete.Enabled = bStnSelected

        If (bStnSelected) Then
            btnMoveUp.Enabled = lvwStations.SelectedItems(0).Index > 0
            btnMoveDown.Enabled = lvwStations.SelectedItems(0).Index < lvwStations.Items.Count - 1
        Else
            btnMoveUp.Enabled = False
            btnMoveDown.Enabled = False
        End If

    End Sub

    Private Function EditStation() As Boolean

        ' The station is fetched again from DBManager by the name in the row's first column, not
        ' taken from the row's Tag.
        If (lvwStations.SelectedItems.Count = 0) Then Return False

        Dim stnItem As ListViewItem = lvwStations.SelectedItems(0)
        Dim sStnName As String = stnItem.SubItems(0).Text

        Dim stnConfig As StationMaster = GetStationConfig(sStnName)
        If (stnConfig Is Nothing) Then Return False

        Dim bResult As Boolean = False

        ' The full station list is passed to the dialog along with the station being edited.
        Using oFrm As New frmEditStation(stnConfig, DBManager.GetStationList)

            If (oFrm.ShowDialog = Windows.Forms.DialogResult.OK) Then
                stnConfig = oFrm.StnConfig
                ' The row and its Tag are updated only after the database accepts the change.
                If (DBManager.UpdateStation(stnConfig)) Then
                    stnItem.SubItems(0).Text = stnConfig.Name
                    stnItem.SubItems(1).Text = stnConfig.Description
                    stnItem.SubItems(2).Text = stnConfig.IPAddress
                    stnItem.SubItems(3).Text = stnConfig.StationType
                    stnItem.Tag = stnConfig
                    m_bStnConfigChanged = True
                    ValidateUI()
                    bResult = True
                End If

            End If

        End Using

        Return bResult

    End Function

    Private Function NewStation() As Boolean
        Dim bResult As Boolean = False

        Using oFrm As New frmEditStation(Nothing, DBManager.GetStationList)
            oFrm.StnConfig = Nothing
            If (oFrm.ShowDialog = Windows.Forms.DialogResult.OK) Then
                Dim stnConfig As StationMaster = oFrm.StnConfig
                stnConfig.CreationDate = DateTime.Now
                stnConfig.AuthTimestamp = DateTime.Now
                ' The current row count, which is the position the new row takes at the end of the
                ' list, is passed to AddStation.
                Dim iNewListIndex As Integer = lvwStations.Items.Count
                If (DBManager.AddStation(stnConfig, iNewListIndex)) Then
                    Dim pListItem = CreateListViewItem(stnConfig)
                    Dim iNewIndex As Integer = lvwStations.Items.Count
                    lvwStations.Items.Insert(iNewIndex, pListItem)
                    ' After the insert, the new row's index equals Count - 1, so SetListPos
                    ' selects the new row.
                    SetListPos(iNewIndex)

                    m_bStnConfigChanged = True
                    ValidateUI()
                    bResult = True
                End If

            End If

        End Using

        Return bResult

    End Function

    Private Function DeleteStation() As Boolean
        If (lvwStations.SelectedItems.Count = 0) Then Return False

        Dim iIndex As Integer = lvwStations.SelectedItems(0).Index
        ' Stations are identified by name for deletion. A row with no StationMaster in its Tag
        ' cannot be deleted.
        Dim stnItem As StationMaster = TryCast(lvwStations.Items(iIndex).Tag, StationMaster)
        If (stnItem Is Nothing) Then Return False

        Dim bResult As Boolean = False
        Dim vAns = MessageBox.Show($"Are you sure you want to delete the configuration for '{stnItem.Name}'?", "Are you sure?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If (vAns = Windows.Forms.DialogResult.Yes) Then
            If (DBManager.DeleteStation(stnItem.Name)) Then
                lvwStations.Items(iIndex).Remove()
                ' The index of the removed row now points at the row that followed it. SetListPos
                ' moves it back if the removed row was last.
                SetListPos(iIndex)
                m_bStnConfigChanged = True
                ValidateUI()
                bResult = True
            End If

        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Selects, focuses and scrolls to the row at lIndex, clamped to the last row. Example: with 5
    ''' rows, deleting index 4 leaves 4 rows, so 4 becomes 3. An empty list gives -1, and nothing is
    ''' selected.
    ''' </summary>
    Private Sub SetListPos(ByVal lIndex As Integer)

        ' Last item deleted.
        If (lIndex >= lvwStations.Items.Count - 1) Then
            lIndex = lvwStations.Items.Count - 1
        End If

        If (lIndex >= 0) Then
            lvwStations.Items(lIndex).EnsureVisible()
            lvwStations.Items(lIndex).Selected = True
            lvwStations.Items(lIndex).Focused = True
        End If

    End Sub

    Private Function MoveStationUp() As Boolean
        If (lvwStations.SelectedItems.Count = 0) Then Return False

        Dim iListIndex As Integer = lvwStations.SelectedItems(0).Index
        ' Index 0 cannot move up. MoveStationDown applies the matching check for the last row.
        If (iListIndex <= 0) Then Return False

        ' Only the list changes here. The new position reaches the configuration through
        ' SetViewOrder when the form closes.
        SwapListItems(iListIndex, iListIndex - 1)
        ValidateUI()
        Return True

    End Function

    Private Function MoveStationDown() As Boolean
        If (lvwStations.SelectedItems.Count = 0) Then Return False

        Dim iListIndex As Integer = lvwStations.SelectedItems(0).Index
        If (iListIndex >= lvwStations.Items.Count - 1) Then Return False

        SwapListItems(iListIndex, iListIndex + 1)
        ValidateUI()
        Return True

    End Function

    ''' <summary>
    ''' Only the upper bound is checked. The callers ensure neither index is negative.
    ''' </summary>
    Private Function SwapListItems(row1 As Integer, row2 As Integer) As Boolean
        If (row1 >= lvwStations.Items.Count) Then Return False
        If (row2 >= lvwStations.Items.Count) Then Return False

        ' Captured before the indices are sorted, so the view scrolls to the destination row the
        ' caller asked for.
        Dim iFocusIndex As Integer = row2

        ' Make sure index1 is less than index 2, this will simplify the 
        ' places that we will be working with the rows.
        If (row2 < row1) Then
            ' Example: moving row 3 up calls (3, 2). The indices become row1 = 2 and row2 = 3,
            ' while the focus index stays 2.
            Dim t = row1
            row1 = row2
            row2 = t
        End If

        Dim pItem1 As ListViewItem = lvwStations.Items(row1)
        Dim pItem2 As ListViewItem = lvwStations.Items(row2)

        ' Perform the swap
        Me.SuspendLayout()

        ' Removing the highest index first leaves the lower index unchanged,
        ' so both removals can use the original row numbers.
        lvwStations.Items.RemoveAt(row2)

        ' Now that row2 is out of the way, remove row1.
        lvwStations.Items.RemoveAt(row1)

        ' Reinsert row2 at the lowest index
        lvwStations.Items.Insert(row1, pItem2)

        ' Reinsert row1 at the highest index
        lvwStations.Items.Insert(row2, pItem1)

        ' The destination row now holds the moved item, which is scrolled into view.
        lvwStations.Items(iFocusIndex).EnsureVisible()

        Me.ResumeLayout()
        Return True

    End Function

    Private Function SetViewOrder() As Boolean
        Dim vNewItemOrder As List(Of String) = New List(Of String)
        ' Rows are read in their displayed order. Rows without a StationMaster Tag are left out of
        ' the saved order.
        For Each item As ListViewItem In lvwStations.Items
            Dim ss As StationMaster = TryCast(item.Tag, StationMaster)
            If (ss IsNot Nothing) Then
                vNewItemOrder.Add(ss.Name)
            End If
        Next

        Dim sOrdrStr As String = String.Join(",", vNewItemOrder.ToArray)
        ' The configuration and the flag change only when the joined string differs, so closing
        ' without reordering reports no view-order change.
        If (sOrdrStr <> App.Configuration.StationViewOrder) Then
            App.Configuration.StationViewOrder = sOrdrStr
            m_bStnViewOrderChanged = True
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the first station whose name matches exactly, or Nothing if none does, in which case
    ''' EditStation does nothing.
    ''' </summary>
    Private Function GetStationConfig(sStnName As String) As StationMaster
        Dim vStationList As List(Of StationMaster) = DBManager.GetStationList
        For Each stnTemp In vStationList
            If (stnTemp.Name = sStnName) Then
                Return stnTemp
            End If
        Next
        Return Nothing
    End Function

End Class
