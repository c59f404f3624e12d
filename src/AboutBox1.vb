''' <summary>
''' The About dialog: the program's title and version, and an OK button that closes it.
''' </summary>
Public Class AboutBox1
    Inherits System.Windows.Forms.Form

    Friend WithEvents OKButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
    Friend WithEvents lblTitle As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

    Public Sub New()
        Text = "About " & Application.ProductName
        lblTitle.Text = Application.ProductName & vbNewLine & "Version " & Application.ProductVersion
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(300, 120)
        Controls.Add(lblTitle)
        Controls.Add(OKButton)
        AcceptButton = OKButton
    End Sub
End Class
