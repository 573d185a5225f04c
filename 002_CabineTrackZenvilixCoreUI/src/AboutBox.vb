''' <summary>
''' Help > About: the program's title, version, company and copyright.
''' </summary>
Public Class AboutBox
    Inherits Form

    Public Sub New()
        Text = "About " & My.Application.Info.Title
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ' The size is fixed, and the label and button are placed to fit it.
        ClientSize = New Size(360, 150)
        Dim Info As New Label With {.Location = New Point(12, 12), .Size = New Size(336, 90), .Name = "lblInfo",
            .Text = String.Join(Environment.NewLine, My.Application.Info.ProductName, "Version " & My.Application.Info.Version.ToString(),
                                My.Application.Info.CompanyName, My.Application.Info.Copyright)}
        ' DialogResult.OK is what ShowDialog returns when this button closes the box; AcceptButton
        ' below also makes Enter press it.
        Dim OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(273, 112), .Name = "btnOK"}
        AddHandler OK.Click, Sub(sender, e) Close()
        Controls.AddRange({Info, OK})
        AcceptButton = OK
    End Sub
End Class
