''' <summary>
''' Help > About: product name, version, copyright, company and description of the program.
''' </summary>
Public NotInheritable Class FormAbout

    Private Sub FormAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The resource strings take the assembly value as {0}, e.g. "About {0}", "Version {0}".
        Me.Text = String.Format(My.Resources.ResourceCommon.ApplicationInfoTitle, My.Application.Info.Title)
        Me.LabelProductName.Text = My.Application.Info.ProductName
        Me.LabelVersion.Text = String.Format(My.Resources.ResourceCommon.ApplicationInfoVersion, My.Application.Info.Version.ToString)
        Me.LabelCopyright.Text = My.Application.Info.Copyright
        Me.LabelCompanyName.Text = String.Format(My.Resources.ResourceCommon.ApplicationInfoCompanyName, My.Application.Info.CompanyName)
        Me.TextBoxDescription.Text = String.Format(My.Resources.ResourceCommon.ApplicationInfoDescription, My.Application.Info.Description)
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Me.Close()
    End Sub

End Class
