' Lists one station's antennas, lets the user add, edit, delete and reorder them, and reports
' whether anything changed. Picking a station in cbStationList calls SaveViewOrder, which stores
' the displayed ID order and then rebuilds the list for the new station through PopulateList. The
' edit and create paths open FrmEditAntenna and write the result through
' AntennaeDBManager.EditAisleAntennaConfigDB, setting _antMasterChanged on success. Row order is
' only persisted into App.Configuration.AntennaViewOrder, which happens again when the form
' closes; callers read the three read-only flags afterwards.
Imports RenleTro.CabineTrack.Zenvilix.Core
Imports Westwind.Utilities

Public Class frmEditAntennae

#Region "Private Properties"

  ''' <summary>
  ''' Set only after a successful database edit, create or delete; OnLoad clears it.
  ''' </summary>
  Private _antMasterChanged As Boolean
  ''' <summary>
  ''' Set only by SaveViewOrder when the stored order text actually changes; OnLoad clears it.
  ''' </summary>
  Private _antViewOrderChanged As Boolean
  ''' <summary>
  ''' Last mouse-up position in list coordinates; the double-click handler hit-tests with these
  ''' because DoubleClick carries no position.
  ''' </summary>
  Private mouseX As Integer
  Private mouseY As Integer
  ''' <summary>
  ''' Filled once in OnLoad; used to pick the per-station antenna limit and passed to the edit
  ''' dialog.
  ''' </summary>
  Private _stationList As New List(Of StationMaster)

#End Region

#Region "Public Properties"

  Public ReadOnly Property AntMasterChanged As Boolean
    Get
      Return _antMasterChanged
    End Get
  End Property

  Public ReadOnly Property AntViewOrderChanged As Boolean
    Get
      Return _antViewOrderChanged
    End Get
  End Property

  ''' <summary>
  ''' True if either the antenna records or the saved order changed.
  ''' </summary>
  Public ReadOnly Property AnyChange As Boolean
    Get
      Return _antMasterChanged Or _antViewOrderChanged
    End Get
  End Property

#End Region

#Region "Event Handlers"

  Private Sub lvwAntennae_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvwAntennae.SelectedIndexChanged

    SetButtonVisibility()

  End Sub

  Private Sub lvwAntennae_MouseUp(sender As Object, e As MouseEventArgs) Handles lvwAntennae.MouseUp

    mouseX = e.X
    mouseY = e.Y

  End Sub

  Private Sub lvwAntennae_DoubleClick(sender As Object, e As EventArgs) Handles lvwAntennae.DoubleClick

    ' The edit itself still returns without action when no row is selected.
    If lvwAntennae.HitTest(mouseX, mouseY) IsNot Nothing Then

      EditAisleAntennaConfig()

    End If

  End Sub

  Private Sub lvwAntennae_KeyDown(sender As Object, e As KeyEventArgs) Handles lvwAntennae.KeyDown

    ' Insert creates directly, without the station check that the context menu's New item
    ' performs.
    Select Case e.KeyCode

      Case Keys.Enter

        EditAisleAntennaConfig()
        e.SuppressKeyPress = True ' Stop the dreaded 'ding' sound

      Case Keys.Insert

        CreateAisleAntennaConfig()

      Case Keys.Delete

        RemoveAisleAntennaConfig()

      Case Keys.Up

        ' The bitwise And yields a non-zero value, read as True, only while Shift is held, so
        ' plain arrows keep moving the selection.
        If e.Modifiers And Keys.Shift Then

          MoveAisleAntennaUp()
          e.SuppressKeyPress = True ' Stop the dreaded 'ding' sound

        End If

      Case Keys.Down

        If e.Modifiers And Keys.Shift Then

          MoveAisleAntennaDown()
          e.SuppressKeyPress = True ' Stop the dreaded 'ding' sound

        End If

    End Select

  End Sub

  Protected Overrides Sub OnLoad(e As EventArgs)

    MyBase.OnLoad(e)

    ' The list stays empty here; it is first filled when a station is chosen and EditValueChanged
    ' triggers SaveViewOrder.
    _stationList = DBManager.GetStationList

    For Each theStation In _stationList

      If theStation.Name <> "" Then

        cbStationList.Properties.Items.Add(theStation.Name)

      End If

    Next


    _antMasterChanged = False
    _antViewOrderChanged = False

    ' With no row and usually no station text yet, Edit, New, Delete and both move buttons start
    ' disabled.
    SetButtonVisibility()

  End Sub

  Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)

    MyBase.OnFormClosed(e)

    ' Runs after the base close handling, so the last displayed order is saved on every close.
    SaveViewOrder()

  End Sub

  Private Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click

    EditAisleAntennaConfig()

  End Sub

  Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click

    CreateAisleAntennaConfig()

  End Sub

  Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click

    RemoveAisleAntennaConfig()

  End Sub

  Private Sub btnMoveUp_Click(sender As Object, e As EventArgs) Handles btnMoveUp.Click

    MoveAisleAntennaUp()

  End Sub

  Private Sub btnMoveDown_Click(sender As Object, e As EventArgs) Handles btnMoveDown.Click

    MoveAisleAntennaDown()

  End Sub

  Private Sub mnuAntennaGrid_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles mnuAntennaGrid.Opening

    Dim itemSelected = lvwAntennae.SelectedItems.Count > 0

    ' Mirrors SetButtonVisibility's rules for the menu, except New, which is always enabled here
    ' and checked on click instead.
    cmiEdit.Enabled = btnEdit.Enabled
    cmiNew.Enabled = True
    cmiDelete.Enabled = itemSelected
    cmiEnabled.Enabled = itemSelected

    cmiEnabled.Visible = False

    If itemSelected Then

      Dim idx = lvwAntennae.SelectedItems(0).Index

      ' With 4 rows and row 3 selected: Move Up is enabled, Move Down is not because 3 is not
      ' below 3.
      cmiMoveUp.Enabled = idx > 0
      cmiMoveDown.Enabled = idx < lvwAntennae.Items.Count - 1

    Else

      cmiMoveUp.Enabled = False
      cmiMoveDown.Enabled = False

    End If

  End Sub

  Private Sub cmiEdit_Click(sender As Object, e As EventArgs) Handles cmiEdit.Click

    EditAisleAntennaConfig()

  End Sub

  Private Sub cmiNew_Click(sender As Object, e As EventArgs) Handles cmiNew.Click

    If cbStationList.Text <> "" Then

      CreateAisleAntennaConfig()
    Else

      MessageBox.Show("Please Select a Station from the ""Select Station"" Dropdown.", "Add Antenna", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

    End If


  End Sub

  Private Sub cmiDelete_Click(sender As Object, e As EventArgs) Handles cmiDelete.Click

    RemoveAisleAntennaConfig()

  End Sub

  Private Sub cmiMoveUp_Click(sender As Object, e As EventArgs) Handles cmiMoveUp.Click

    MoveAisleAntennaUp()

  End Sub

  Private Sub cmiMoveDown_Click(sender As Object, e As EventArgs) Handles cmiMoveDown.Click

    MoveAisleAntennaDown()

  End Sub

  Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click

    Me.Close()

  End Sub

  Private Sub cbStationList_EditValueChanged(sender As Object, e As EventArgs) Handles cbStationList.EditValueChanged

    ' Saves the listed station's order, then lists the newly selected station.
    SaveViewOrder()

  End Sub

#End Region

#Region "Methods"

  Private Sub PopulateList()

    If lvwAntennae.Items.Count > 0 Then

      lvwAntennae.Items.Clear()

    End If

    Dim antennae As List(Of AntennaMaster) = AntennaeDBManager.GetAntennaMasterList(cbStationList.Text)

    ' Saved IDs are placed first, in saved order; IDs not found for this station are skipped.
    ' Example: order "A3,A1" with antennas A1, A2, A3 gives rows A3, A1, A2.
    Dim viewOrder As New List(Of String)(App.Configuration.AntennaViewOrder.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries))

    For Each antAsString In viewOrder

      For Each antenna In antennae

        ' Removing the match before Exit For keeps it from being added again in the loop below,
        ' and stops the enumeration before the changed list is touched again.
        If antenna.AntennaID = antAsString Then

          antennae.Remove(antenna)
          lvwAntennae.Items.Add(BuildAntennaItem(antenna))
          Exit For

        End If

      Next

    Next

    If antennae IsNot Nothing Then

      ' Antennas absent from the saved order follow in the order the database returned them.
      For Each antenna As AntennaMaster In antennae

        lvwAntennae.Items.Add(BuildAntennaItem(antenna))

      Next

    End If

    SetButtonVisibility()

  End Sub

  Private Function BuildAntennaItem(antenna As AntennaMaster) As ListViewItem

    ' Column 1 holds the ID that the edit path reads back; Enabled shows "Yes" only for -1, any
    ' other value shows "No". The Tag keeps the record for removal and order saving.
    Dim theItem = New ListViewItem(New String() {antenna.PortalName, antenna.AntennaID, If(antenna.Enabled = -1, "Yes", "No"), antenna.TimeStamp.ToString})

    theItem.Tag = antenna

    Return theItem

  End Function

  Private Sub SetButtonVisibility()

    Dim itemSelected = lvwAntennae.SelectedItems.Count > 0

    btnEdit.Enabled = itemSelected
    ' New depends only on a station being chosen, not on a row selection.
    btnNew.Enabled = cbStationList.Text <> ""

    btnDelete.Enabled = itemSelected

    If itemSelected Then

      btnMoveUp.Enabled = lvwAntennae.SelectedItems(0).Index > 0

      ' Example: 3 rows with row 0 selected enables Move Down but not Move Up.
      btnMoveDown.Enabled = lvwAntennae.SelectedItems(0).Index < lvwAntennae.Items.Count - 1

    Else

      btnMoveUp.Enabled = False

      btnMoveDown.Enabled = False

    End If

  End Sub

  Private Function EditAisleAntennaConfig() As Boolean

    If lvwAntennae.SelectedItems.Count = 0 Then Return False

    Dim selectedItem = lvwAntennae.SelectedItems(0)

    ' The ID is read from the displayed column, not from the Tag.
    Dim antennaID = selectedItem.SubItems(1).Text

    ' A fresh copy is loaded from the database; if the ID is no longer there, nothing is edited.
    Dim theAntenna = GetAntennaFromListbox(antennaID)
    If theAntenna Is Nothing Then Return False

    Dim theChanged = False

    ' The dialog receives the record, all of the station's current antennas, the station name and
    ' every station.
    Using theForm As New FrmEditAntenna(theAntenna, AntennaeDBManager.GetAntennaMasterList(cbStationList.Text), cbStationList.Text, _stationList)

      If theForm.ShowDialog = DialogResult.OK Then

        theAntenna = theForm.AntMaster

        If AntennaeDBManager.EditAisleAntennaConfigDB(theAntenna, "Editing") Then

          ' Only on a successful save is the row rewritten in place, so its position in the view
          ' order is kept.
          selectedItem.SubItems(0).Text = theAntenna.PortalName
          selectedItem.SubItems(1).Text = theAntenna.AntennaID
          selectedItem.SubItems(2).Text = If(theAntenna.Enabled = -1, "Yes", "No")
          selectedItem.SubItems(3).Text = theAntenna.TimeStamp.ToString
          selectedItem.Tag = theAntenna

          _antMasterChanged = True
          SetButtonVisibility()

          theChanged = True

        End If

      End If

    End Using

    Return theChanged

  End Function

  Private Function CreateAisleAntennaConfig() As Boolean

    ' Default limit is 32 rows; a station whose type is "Portal" allows 8.
    Dim MaxAntCount = 32

    For Each station In _stationList

      If station.Name = cbStationList.SelectedItem AndAlso station.StationType = "Portal" Then

        MaxAntCount = 8

        Exit For

      End If

    Next

    Dim antennaCount = lvwAntennae.Items.Count

    ' Example: a Portal station already showing 8 rows gets the message and no dialog.
    If antennaCount >= MaxAntCount Then

      MessageBox.Show($"You may only have {MaxAntCount} entries listed under the location.", "Zenvilix Info", MessageBoxButtons.OK, MessageBoxIcon.Information)

      Return False

    End If

    Dim theChanged = False
    Dim theAntenna As AntennaMaster = Nothing

    ' No existing record is passed and AntMaster is cleared, so the new record comes only from
    ' AntMaster after OK.
    Using theForm As New FrmEditAntenna(theAntenna, AntennaeDBManager.GetAntennaMasterList(cbStationList.Text), cbStationList.Text, _stationList)

      theForm.AntMaster = Nothing

      If theForm.ShowDialog = DialogResult.OK Then

        theAntenna = theForm.AntMaster

        If AntennaeDBManager.EditAisleAntennaConfigDB(theAntenna, "Creating") Then

          Dim theItem = BuildAntennaItem(theAntenna)

          ' New rows go at the end and are selected; their place enters the saved order on the
          ' next SaveViewOrder.
          Dim pos = lvwAntennae.Items.Count
          lvwAntennae.Items.Insert(pos, theItem)

          SelectItem(pos)

          _antMasterChanged = True

          SetButtonVisibility()

          theChanged = True

        End If

      End If

    End Using

    Return theChanged

  End Function

  Private Function RemoveAisleAntennaConfig() As Boolean

    If lvwAntennae.SelectedItems.Count = 0 Then Return False

    Dim pos = lvwAntennae.SelectedItems(0).Index
    ' Removal uses the record stored in the Tag, not a fresh database copy.
    Dim theAntenna = TryCast(lvwAntennae.Items(pos).Tag, AntennaMaster)

    If theAntenna Is Nothing Then Return False

    Dim theChanged = False

    If MessageBox.Show($"Are you sure you want to remove the Antenna Config for ""{theAntenna.AntennaID}""?", "Zenvilix", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

      If AntennaeDBManager.EditAisleAntennaConfigDB(theAntenna, "Delete") Then

        lvwAntennae.Items(pos).Remove()

        ' Selects the row that took the removed one's place. Example: deleting row 2 of 3 leaves 2
        ' rows, and SelectItem clamps 2 to 1.
        SelectItem(pos)

        _antMasterChanged = True
        SetButtonVisibility()

        theChanged = True

      End If

    End If

    Return theChanged

  End Function

  Private Sub SelectItem(idx As Integer)

    ' Clamps to the last row; on an empty list the index becomes -1 and nothing is selected.
    If idx >= lvwAntennae.Items.Count - 1 Then idx = lvwAntennae.Items.Count - 1

    If idx >= 0 Then

      lvwAntennae.Items(idx).EnsureVisible()
      lvwAntennae.Items(idx).Selected = True
      lvwAntennae.Items(idx).Focused = True

    End If

  End Sub

  Private Function MoveAisleAntennaUp() As Boolean

    If lvwAntennae.SelectedItems.Count = 0 Then Return False

    Dim idx = lvwAntennae.SelectedItems(0).Index

    If idx <= 0 Then Return False

    SwapItems(idx, idx - 1)

    SetButtonVisibility()

    Return True

  End Function

  Private Function MoveAisleAntennaDown() As Boolean

    If lvwAntennae.SelectedItems.Count = 0 Then Return False

    Dim idx = lvwAntennae.SelectedItems(0).Index

    If idx >= lvwAntennae.Items.Count - 1 Then Return False

    ' Moves are display-only until SaveViewOrder stores the new order.
    SwapItems(idx, idx + 1)

    SetButtonVisibility()

    Return True

  End Function

  Private Function SwapItems(idx1 As Integer, idx2 As Integer) As Boolean

    ' Only upper bounds are checked; both move methods ensure neither index is negative.
    If idx1 >= lvwAntennae.Items.Count Then Return False
    If idx2 >= lvwAntennae.Items.Count Then Return False

    ' The original second index is where the moved row ends up, so that row is scrolled into view.
    Dim keepIdx = idx2

    If (idx2 < idx1) Then

      Dim pos = idx1
      idx1 = idx2
      idx2 = pos

    End If

    Dim itemAboveUp = lvwAntennae.Items(idx1)
    Dim itemBelowDown = lvwAntennae.Items(idx2)

    Me.SuspendLayout()

    ' The higher index is removed first so the lower index still points at the same row.
    lvwAntennae.Items.RemoveAt(idx2)
    lvwAntennae.Items.RemoveAt(idx1)

    ' Example: rows A,B,C swapping 0 and 1: removals leave C, inserting B at 0 gives B,C,
    ' inserting A at 1 gives B,A,C.
    lvwAntennae.Items.Insert(idx1, itemBelowDown)
    lvwAntennae.Items.Insert(idx2, itemAboveUp)

    lvwAntennae.Items(keepIdx).EnsureVisible()

    Me.ResumeLayout()

    Return True

  End Function

  ''' <summary>
  ''' Runs on every close and before another station is listed. Only the currently listed
  ''' station's IDs are written, comma-joined in
  ''' display order, e.g. rows A3 then A1 give "A3,A1". The flag is set only when the text differs
  ''' from the stored setting.
  ''' </summary>
  Private Function SaveViewOrder() As Boolean

    Dim tempView As New List(Of String)

    For Each theItem As ListViewItem In lvwAntennae.Items

      ' Rows whose Tag is not an AntennaMaster are left out of the saved order.
      Dim theAntenna = TryCast(theItem.Tag, AntennaMaster)

      If theAntenna IsNot Nothing Then

        tempView.Add(theAntenna.AntennaID)

      End If

    Next

    Dim newOrder = String.Join(",", tempView.ToArray)

    ' An empty list, with no station selected yet, keeps the saved order.
    If tempView.Count > 0 AndAlso newOrder <> App.Configuration.AntennaViewOrder Then

      App.Configuration.AntennaViewOrder = newOrder

      _antViewOrderChanged = True

    End If

    lvwAntennae.Items.Clear()

    ' PopulateList reads cbStationList.Text, so after a station change the newly selected station
    ' is shown.
    PopulateList()

    Return True

  End Function

  Private Function GetAntennaFromListbox(antennaID As String) As AntennaMaster

    ' Queries the database for the selected station's antennas each time and returns the first ID
    ' match, or Nothing.
    Dim theList As List(Of AntennaMaster) = AntennaeDBManager.GetAntennaMasterList(cbStationList.Text)

    For Each theAnt In theList

      If theAnt.AntennaID = antennaID Then

        Return theAnt

      End If

    Next

    Return Nothing

  End Function


#End Region

End Class
