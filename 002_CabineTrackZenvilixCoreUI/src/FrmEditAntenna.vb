' Dialog for adding or editing one antenna of a station. The constructor picks Add or Edit by
' whether an antenna is passed in. OnLoad then sets the title, locks the ID when editing and
' builds the field validator with its defaults and ranges. Pressing OK runs the validator, then a
' duplicate-ID check against the station's antenna list, then builds a fresh AntennaMaster from
' the fields. After a DialogResult of OK, the caller reads that object through AntMaster.
Option Explicit On

Imports System.Collections.Generic
Imports RenleTro.CabineTrack.Zenvilix.Core
Imports RenleTro.Windows.Forms

Public Class FrmEditAntenna

    Private mAntennaMaster As AntennaMaster

    Private ReadOnly mAntennaList As List(Of AntennaMaster)

    Private ReadOnly mStationList As List(Of StationMaster)

    ''' <summary>
    ''' ID of the antenna being edited, set in OnLoad. It stays 0 when adding, and validInputFields
    ''' relies on that to tell the two modes apart.
    ''' </summary>
    Private mAntennaId As Integer

    Private mCurrentAction As String

    ''' <summary>
    ''' After OK this returns the new object built by saveFields, not the one passed to the
    ''' constructor.
    ''' </summary>
    Public Property AntMaster As AntennaMaster
        Get
            Return mAntennaMaster
        End Get
        Set(value As AntennaMaster)
            mAntennaMaster = value
        End Set
    End Property

    ''' <summary>
    ''' AntMaster is the antenna to edit, or Nothing to add one to StationName; AntennaList holds the
    ''' station's antennas, against which a new ID is checked.
    ''' </summary>
    Public Sub New(AntMaster As AntennaMaster, AntennaList As List(Of AntennaMaster), StationName As String, StationList As List(Of StationMaster))
        InitializeComponent()
        mAntennaMaster = AntMaster
        mAntennaList = If(AntennaList, New List(Of AntennaMaster))
        mStationList = StationList
        mCurrentAction = If(AntMaster Is Nothing, "Add", "Edit")
        txtStation.Text = StationName
        ' An edited antenna shows its own state and time; a new one keeps the designer's defaults.
        If AntMaster IsNot Nothing Then
            chbEnabled.Checked = AntMaster.Enabled <> 0
            dateLastUpdate.EditValue = AntMaster.TimeStamp
        End If
    End Sub

#Region " DIALOG EVENT HANDLERS "

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Text = If(mAntennaMaster Is Nothing, "Add", "Edit") & " Antenna"
        ' When editing, the ID box is read-only, so the antenna's ID cannot be changed; its value
        ' is kept for the duplicate check.
        If Text = "Edit Antenna" Then
            mAntennaId = mAntennaMaster.AntennaID
            txtAntennaID.ReadOnly = True
        End If
        initFormValidator()
    End Sub

#End Region

#Region " RADIO BUTTON ACTIONS "

    Private Sub BtnShowAllFields_Click(sender As Object, e As EventArgs)
        ' Toggles between a compact height of 215 and a full height of 511; any other height goes
        ' to full.
        If Size.Height = 511 Then
            Size = New Size(801, 215)
            Exit Sub
        End If

        Size = New Size(801, 511)
    End Sub

#End Region

#Region " BUTTON EVENT HANDLERS "

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The validator runs first, then the duplicate-ID check, and fields are saved only if both
        ' pass.
        If Not mValidator.AllControlsAreValid Then Exit Sub
        If Not validInputFields() Then Exit Sub
        ' fields are valid save the values and exit the form
        saveFields()
        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Closes without calling saveFields, so AntMaster still holds whatever was passed in.
    ''' </summary>
    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

#End Region

#Region " FIELD VALIDATION "

    Private mValidator As RenleTro.Windows.Forms.FormValidator

    Private Const mStationRegEx As String = "^[a-zA-Z_0-9 ]{1,30}$"
    Private Const mAntennaIDRegEx As String = "^[0-9]{3,3}$"

    Private Sub initFormValidator()
        ' setup automatic field validation, on every control validated event
        ' reenable/disable btnOK
        mValidator = New FormValidator()
        ' The OK button follows the validity of whichever control was validated most recently.
        AddHandler mValidator.ControlValidated, AddressOf OnControlValidated
        ' get default values, if AntMaster is empty use default values
        Dim antenna As New AntennaMaster
        If mAntennaMaster IsNot Nothing Then antenna = mAntennaMaster
        ' An ID of 0 counts as unset and shows as 1. When editing, antenna is the passed object
        ' itself, so this also writes to it.
        If antenna.AntennaID = 0 Then antenna.AntennaID = 1
        mValidator.AddCustomRegEx(txtPortal, antenna.PortalName, mStationRegEx, True)
        ' Ranges are: ID 1 to 128, power 10.0 to 32.5 (default 20), sensitivity -70 to -30
        ' (default -60). The portal name must be 1 to 30 letters, digits, underscores or spaces.
        mValidator.AddInteger(txtAntennaID, If(antenna.AntennaID = Nothing, 1, antenna.AntennaID), 1, 128, False, False)
        mValidator.AddDouble(txtPower, If(antenna.TxPower = Nothing, 20, CInt(antenna.TxPower)), 10.0, 32.5, 4, False, False)
        mValidator.AddInteger(txtSensitivity, If(antenna.RxSensitivity = Nothing, -60, antenna.RxSensitivity), -70, -30, False, False)
    End Sub

    Private Sub OnControlValidated(control As Control, isValid As Boolean)
        Me.btnOK.Enabled = isValid
    End Sub

    Private Function validInputFields() As Boolean

        Dim sAntennaID As String = txtAntennaID.Text.Trim()

        For Each antenna As AntennaMaster In mAntennaList
            If sAntennaID = antenna.AntennaID Then
                ' A match is skipped only when editing and it is the antenna's own ID. For
                ' example, editing antenna 5 with 5 in the list passes, while adding 5 (mAntennaId
                ' 0) shows the message.
                If (Not (mAntennaId = 0) And (mAntennaId = sAntennaID)) Then
                    Continue For
                End If

                ' antenna ID already exists
                Dim sMsg As String =
                    $"An Antenna ID  with the specified value /'{sAntennaID}'  already exists in database. Please enter a unique Antenna Id"

                MessageBox.Show(sMsg,
                    "Antenna ID already exists", MessageBoxButtons.OK,
                    MessageBoxIcon.Exclamation)
                Return False
            End If
        Next

        Return True
    End Function

    Private Sub saveFields()
        If Not mValidator.AllControlsAreValid Then Exit Sub
        ' RFIDAntenna starts equal to the entered ID. Power text goes through CInt, so a fraction
        ' is rounded, for example 20.7 becomes 21.
        mAntennaMaster = New AntennaMaster() With {.StationName = txtStation.Text.Trim(), .PortalName = txtPortal.Text.Trim(), .AntennaID = CInt(txtAntennaID.Text.Trim()), .TxPower = CInt(txtPower.Text.Trim()), .RxSensitivity = CInt(txtSensitivity.Text.Trim()), .RFIDAntenna = CInt(txtAntennaID.Text.Trim()), .Enabled = chbEnabled.Checked(), .TimeStamp = DateTime.Now}

        ' Only when adding do IDs 1, 2 and 3 get RFIDAntenna 9, 17 and 25. Other IDs, and every
        ' edit, keep RFIDAntenna equal to the ID.
        If mCurrentAction = "Add" Then

            Select Case mAntennaMaster.AntennaID
                Case "1"
                    mAntennaMaster.RFIDAntenna = 9

                    Exit Sub

                Case "2"
                    mAntennaMaster.RFIDAntenna = 17

                    Exit Sub

                Case "3"
                    mAntennaMaster.RFIDAntenna = 25

                    Exit Sub

            End Select

        End If
    End Sub

#End Region

End Class
