Imports AlreLor.LogParserLizard

''' <summary>Closing the main window, ten days after the last backup, zips the user's query set, snippets, constants and favourites into the Backup folder.</summary>
<Collection("Jobs")>
Public Class JobsBackupTests

    <Fact>
    Public Sub ClosingAfterTenDaysWritesBackupZip()
        Dim main = JobsSetup.MainWindow()
        MyAppSettings.LastTimeFileBackupWasMade = Date.Today.AddDays(-10)
        ' Snippets and constants were never saved here: the backup goes on without them.
        Dim favorites = Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Favorites")
        Directory.CreateDirectory(favorites)
        File.WriteAllText(Path.Combine(favorites, "notes.rtf"), "a note")
        Dim zip = Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Backup", "LplBackup." & Date.Today.ToString("yyyy-MM-dd") & ".zip")
        ' The unregistered copy's closing message is answered too.
        Try
            JobsSetup.CloseForm(main)
        Finally
            MyAppSettings.LastTimeFileBackupWasMade = Date.Today
        End Try
        Assert.True(JobsSetup.WaitFor(Function() File.Exists(zip), 30, answer:=False), "no backup zip")
        Assert.True(JobsSetup.WaitFor(Function()
                                          Try
                                              Using z = IO.Compression.ZipFile.OpenRead(zip)
                                                  Dim names = z.Entries.Select(Function(e) e.FullName).ToList()
                                                  Return names.SequenceEqual({Path.GetFileName(MyAppSettings.DefaultQuerySet), "notes.rtf"})
                                              End Using
                                          Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is InvalidDataException
                                              ' Still being written.
                                              Return False
                                          End Try
                                      End Function, 30, answer:=False), "backup lacks the user's files")
    End Sub
End Class
