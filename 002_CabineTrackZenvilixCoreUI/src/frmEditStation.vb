Imports RenleTro
Imports RenleTro.CabineTrack
Imports RenleTro.CabineTrack.Zenvilix
Imports RenleTro.CabineTrack.Zenvilix.Core
Imports RenleTro.Logger
Imports RenleTro.Windows.Forms
Imports System.Text

Public Class frmEditStation
#Region "Constants"

    ''' <summary>
    ''' This allows at most 18 characters, while txtName.MaxLength is 20, so 19- or 20-character
    ''' names fail validation.
    ''' </summary>
    Private Const VALID_NAME_REGEX = "^[A-Za-z][A-Za-z0-9 _-]{0,17}$"
    Private Const VALID_ACTIVATIONKEY_REGEX = "^[A-Za-z0-9/+]{1,100}$"
    ''' <summary>
    ''' The "=" is allowed for Base64 padding. The 1250 limit matches rtxLicenseKey.MaxLength.
    ''' </summary>
    Private Const VALID_LICENSEKEY_REGEX = "^[A-Za-z0-9+/=]{1,1250}$"

#End Region

#Region "Class Level Declarations"

    Private mvStation As StationMaster
    Private ReadOnly mvStationList As List(Of StationMaster)

#End Region

#Region "Constructor"

    ''' <summary>
    '''     Constructs a new instance of the <see cref="frmEditStation" />
    ''' </summary>
    ''' <param name="StnConfig">The <see cref="StationMaster" /> instance.</param>
    Public Sub New(StnConfig As StationMaster, StnList As List(Of StationMaster))
        InitializeComponent()

        mvStation = StnConfig
        mvStationList = StnList
    End Sub

#End Region

#Region "Public Properties"

    Public Property StnConfig As StationMaster
        Get
            Return mvStation
        End Get

        Set
            mvStation = Value
        End Set
    End Property

#End Region

#Region "Protected Overrides Functions"

    ''' <summary>
    ''' Performs initial form setup.
    ''' </summary>
    ''' <param name="e">The event arguments.</param>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        Me.Text = If(mvStation Is Nothing, "Add New", "Edit") & " Station"
        SetupForm()

    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Occurs when the OK or Save command source is invoked.
    ''' </summary>
    ''' <param name="sender">
    ''' Contains a reference to the control/object that raised the event.
    ''' </param>
    ''' <param name="e">Contains the event data.</param>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        ' Short-circuiting means the duplicate message boxes appear only after every field has
        ' passed validation.
        If mvValidator.AllControlsAreValid() AndAlso ValidateDuplicateNameAndIP() Then

            UpdateStationMaster()

            ' The caller reads the result through StnConfig after ShowDialog returns OK.
            DialogResult = DialogResult.OK
            Close()

        End If

    End Sub

    ''' <summary>
    ''' Occurs when the Cancel command source is invoked.
    ''' </summary>
    ''' <param name="sender">
    ''' Contains a reference to the control/object that raised the event.
    ''' </param>
    ''' <param name="e">Contains the event data.</param>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        Close()

    End Sub

    ''' <summary>
    ''' Validation function call back to determine whether or not entire form is valid.
    ''' </summary>
    ''' <param name="ctrl">
    ''' The <see
    '''         cref="Control" />
    ''' responsible for raising the event.
    ''' </param>
    ''' <param name="validated">
    ''' Boolean value indicating whether or not the specific control currently being evaluated is valid.
    ''' </param>
    ''' <remarks>This method assumes that, if a specific control is invalid, then the <paramref name="Validated" /> the parameter will be
    '''     <b>passed in as False.</b> With this assumption, it is therefore not necessary to iterate through all controls added to the
    ''' <see cref="FormValidator" /> object to determine validity of the form.
    '''     <note type="">Therefore, there is no need to use
    ''' <b>Linq</b> to find invalid objects.</note>
    '''     <note type="">This event is raised whenever *any* field is validated, not just the current field
    ''' being validated.</note>
    ''' </remarks>
    Private Sub ValidatedCallback(ByVal ctrl As Control, ByVal validated As Boolean)
        btnOK.Enabled = validated
    End Sub


#End Region

#Region "Private Functions and Methods"

    ''' <summary>
    '''     Initializes class level objects and performs basic form setup.
    ''' </summary>
    Private Sub SetupForm()

        'Initialize the form validator
        '-----------------------------
        mvValidator = New FormValidator
        AddHandler mvValidator.ControlValidated, AddressOf ValidatedCallback

        ' Disabling the name on edit also tells ValidateDuplicateNameAndIP which mode it is in.
        txtName.Enabled = (mvStation Is Nothing)

        'Determine the proper Station to use when populating the form controls:
        '-------------------------------
        '     If the current mvStation is not Nothing, then we're editing an existing Station.  
        '     If the current mvStation is Nothing then we're adding a new Station, 
        '     but we still need to 
        '     initialize a new instance of the Station so that the user has
        '     default values we can show the user.
        Dim vStation As New StationMaster

        'Assign mvStation if this is an Edit (i.e. if we're EDITING an existing mvStation):
        '---------------------------------------------------------------------------------
        If mvStation IsNot Nothing Then vStation = mvStation


        ' An unrecognised or empty StationType leaves the designer default, which is Portal
        ' checked.
        If vStation IsNot Nothing AndAlso vStation.StationType = "Portal" Then
            chkPortalType.Checked = True
            chkHerculesType.Checked = False
            chkMobileType.Checked = False
            chkEclipseType.Checked = False
        ElseIf vStation IsNot Nothing AndAlso vStation.StationType = "Hercules" Then
            chkHerculesType.Checked = True
            chkPortalType.Checked = False
            chkEclipseType.Checked = False
            chkMobileType.Checked = False
        ElseIf vStation IsNot Nothing AndAlso vStation.StationType = "Eclipse" Then
            chkMobileType.Checked = False
            chkHerculesType.Checked = False
            chkPortalType.Checked = False
            chkEclipseType.Checked = True
        ElseIf vStation IsNot Nothing AndAlso vStation.StationType = "Mobile" Then
            chkMobileType.Checked = True
            chkHerculesType.Checked = False
            chkPortalType.Checked = False
            chkEclipseType.Checked = False
        End If

        'Link the Station control fields with the corresponding Station property value, 
        'using the validation object:
        '-----------------------------------------------------------------------------

        mvValidator.AddCustomRegEx(txtName, vStation.Name, VALID_NAME_REGEX, True)
        ' The description uses the name pattern: it must start with a letter and be at most 18
        ' characters, matching txtDescription.MaxLength.
        mvValidator.AddCustomRegEx(txtDescription, vStation.Description, VALID_NAME_REGEX, True)
        mvValidator.AddIPAddress(txtIPAddress, vStation.IPAddress)
        mvValidator.AddCustom(rtxActivationKey, vStation.ActivationKey, AddressOf ValidateActivationKey, True)
        mvValidator.AddCustomRegEx(rtxLicenseKey, vStation.LicenseKey, VALID_LICENSEKEY_REGEX, True)
        ' An edited station shows its stored duplicate time; a new one, or one stored outside
        ' nudDuplicate's 4..86400, keeps the designer value of 300.
        If vStation.TagMgrDupTime >= nudDuplicate.Minimum AndAlso vStation.TagMgrDupTime <= nudDuplicate.Maximum Then nudDuplicate.Value = vStation.TagMgrDupTime

    End Sub

    Protected Function ValidateActivationKey(Ctrl As Control) As Boolean
        ' An empty activation key is invalid.
        If String.IsNullOrEmpty(Ctrl.Text) Then
            Return False
        Else
            Dim key As String = Ctrl.Text.Trim()

            ' The trimmed text is written back so that UpdateStationMaster, which copies
            ' rtxActivationKey.Text as it stands, saves the key without surrounding whitespace.
            Ctrl.Text = key

            Return Not String.IsNullOrEmpty(GetStationTypeFromKey(key))
        End If
    End Function

    Private Function GetStationTypeFromKey(key As String) As String
        Dim stationType As String = Nothing

        ' Text that is not valid Base64 makes FromBase64String throw. The error is logged and
        ' Nothing is returned, so the key is rejected rather than crashing the form.
        Try
            ' Convert to Byte Array
            Dim bytes As Byte() = Convert.FromBase64String(key)

            'Convert to String
            Dim keyStr As String = Encoding.UTF8.GetString(bytes)

            'Split String
            Dim stationArr As String() = keyStr.Split("|"c)

            ' A decoded key with one or two "|"-separated fields yields its first field as the
            ' station type. Three or more fields yield Nothing, which ValidateActivationKey treats
            ' as invalid. An empty first field also fails, because IsNullOrEmpty rejects it.
            If stationArr.Count <= 2 Then
                stationType = stationArr(0)
            Else
                stationType = Nothing
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "frmEditStation.GetStationTypeFromKey() - {0} - {1}", key, ex.Message)
        End Try

        Return stationType
    End Function

    Private Function ValidateDuplicateNameAndIP() As Boolean
        Dim vName As String = txtName.Text.Trim()

        'Validate the vName name to see if it is already in use
        'Note: This checks for duplicates when ADDING new Stations.
        If txtName.Enabled Then
            ' This runs only when adding, since txtName is disabled when editing.
            For Each s In mvStationList
                If vName = s.Name Then
                    MessageBox.Show(
                            String.Format("The station name ""{0}"" is invalid. This Name has already been used.",
                                          vName), "Invalid Entry",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
            Next
        End If

        'Validate the vIP address to see if it is already in use
        'Note: This checks for duplicates when ADDING or UPDATING Stations.
        Dim vIP As String = txtIPAddress.Text.Trim()

        If vIP <> "0.0.0.0" Then

            For Each s In mvStationList
                ' Skipping the entry with the same name keeps an edited station from clashing with
                ' its own stored IP. This depends on the name being locked while editing.
                If vName <> s.Name AndAlso vIP = s.IPAddress Then
                    MessageBox.Show(
                            String.Format("The IP address ""{0}"" is already in use by the station ""{1}"".", vIP,
                                          s.Name), "Invalid Entry",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

            Next
        End If

        Return True

    End Function

    ''' <summary>
    '''     Updates the current Station from the control values.
    ''' </summary>
    Private Sub UpdateStationMaster()

        ' If validation fails here, mvStation keeps its previous value.
        If Not mvValidator.AllControlsAreValid() Then Exit Sub

        ' A new instance is built, so the StationMaster passed in is left as it was. Fields not
        ' assigned below keep StationMaster's defaults.
        mvStation = New StationMaster

        mvStation.Name = txtName.Text.Trim()
        mvStation.Description = txtDescription.Text.Trim()
        mvStation.IPAddress = txtIPAddress.Text.Trim()

        ' The checkbox handlers keep exactly one box checked. That makes this order matter only if
        ' that rule changes; Mobile is the fallback.
        If chkPortalType.Checked Then
            mvStation.StationType = "Portal"
        ElseIf chkHerculesType.Checked Then
            mvStation.StationType = "Hercules"
        ElseIf chkEclipseType.Checked Then
            mvStation.StationType = "Eclipse"
        Else
            mvStation.StationType = "Mobile"
        End If

        mvStation.ActivationKey = rtxActivationKey.Text
        mvStation.LicenseKey = rtxLicenseKey.Text
        mvStation.TagMgrDupTime = CInt(nudDuplicate.Value)

    End Sub

    Private Sub chkPortalType_CheckedChanged(sender As Object, e As EventArgs) Handles chkPortalType.CheckedChanged
        If chkPortalType.Checked Then
            ' The box that raised this event is already checked. The nested
            ' ValidateAtleastOneStationChecked calls triggered by these assignments therefore find
            ' a checked box and change nothing.
            chkHerculesType.Checked = False
            chkMobileType.Checked = False
            chkEclipseType.Checked = False
        Else
            ValidateAtleastOneStationChecked()
        End If

    End Sub

    Private Sub chkHerculesType_CheckedChanged(sender As Object, e As EventArgs) Handles chkHerculesType.CheckedChanged
        If chkHerculesType.Checked Then
            chkPortalType.Checked = False
            chkMobileType.Checked = False
            chkEclipseType.Checked = False
        Else
            ValidateAtleastOneStationChecked()
        End If
    End Sub

    Private Sub chkMobileType_CheckedChanged(sender As Object, e As EventArgs) Handles chkMobileType.CheckedChanged
        If chkMobileType.Checked Then
            chkPortalType.Checked = False
            chkHerculesType.Checked = False
            chkEclipseType.Checked = False
        Else
            ValidateAtleastOneStationChecked()
        End If
    End Sub

    Private Sub chkEclipseType_CheckedChanged(sender As Object, e As EventArgs) Handles chkEclipseType.CheckedChanged
        If chkEclipseType.Checked Then
            chkPortalType.Checked = False
            chkMobileType.Checked = False
            chkHerculesType.Checked = False
        Else
            ValidateAtleastOneStationChecked()
        End If
    End Sub

    Private Sub ValidateAtleastOneStationChecked()
        ' Unchecking the only checked box, Portal included, re-checks Portal, so the type can
        ' never be left blank.
        If chkPortalType.Checked = False AndAlso chkHerculesType.Checked = False AndAlso chkMobileType.Checked = False AndAlso chkEclipseType.Checked = False Then
            chkPortalType.Checked = True

        End If
    End Sub

#End Region

#Region "Private Declarations"

    Private mvValidator As FormValidator
    Private mvValidatorForDup As FormValidator

#End Region

End Class
