Public NotInheritable Class RoborunSplash

    Private Sub RoborunSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Set up the dialog text at runtime according to the application's assembly information.  

        Dim roborunVersionDate As New Date(2000, 1, 1)
        ' The build number counts days from 1 Jan 2000, so build 100 shows as 4/10/00.
        Dim compileDate As Date = roborunVersionDate.AddDays(My.Application.Info.Version.Build)


        'Application title
        ApplicationTitle.Text = My.Application.Info.Title

        'Copyright info
        Copyright.Text = My.Application.Info.Copyright
        ' This fills in the designer's "Rev {0}.{1}. {2}" template, which has no placeholders left
        ' after one run.
        Version.Text = String.Format(Version.Text, My.Application.Info.Version.Major, My.Application.Info.Version.Minor, compileDate.ToString("M/d/yy"))

    End Sub

End Class
