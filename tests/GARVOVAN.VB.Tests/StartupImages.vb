''' <summary>
''' EnhancedDataGridTableStyle loads images/ButtonIcon.ico under Application.StartupPath, which under
''' the NUnit console is the runner's folder: the icon the build puts beside the tests goes there.
''' </summary>
<SetUpFixture> Public Class StartupImages
    <OneTimeSetUp> Public Sub CopyButtonIcon()
        Dim strTarget As String = IO.Path.Combine(Application.StartupPath, "images")
        IO.Directory.CreateDirectory(strTarget)
        IO.File.Copy(IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "images", "ButtonIcon.ico"), IO.Path.Combine(strTarget, "ButtonIcon.ico"), True)
    End Sub
End Class
