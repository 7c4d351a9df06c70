''' <summary>
''' Exercises iniset.inifile on a temporary path that does not exist at first. It checks that reads
''' fall back to the supplied default, that writes find sections and keys without regard to case,
''' and that a whole section can be removed while the others stay.
''' </summary>
Public Class IniTests
    <Fact>
    Public Sub Inifile_reads_writes_and_removes_sections()
        Dim file = Path.GetTempFileName()
        ' GetTempFileName creates an empty file, so it is deleted to make the first read face a
        ' missing file.
        IO.File.Delete(file)
        Try
            Assert.Equal("5", iniset.inifile("readpart", file, "MDBsettings", "Time_three", "5"))
            iniset.inifile("write", file, "MDBsettings", "Time_three", "9")
            iniset.inifile("write", file, "time", "time", "1500")
            iniset.inifile("write", file, "MDBsettings", "EndEvent", "2")
            ' Lower-case names overwrite the earlier Time_three value instead of adding a second
            ' key.
            iniset.inifile("write", file, "mdbsettings", "time_three", "7")
            Assert.Equal("7", iniset.inifile("readpart", file, "MDBsettings", "Time_three", "5"))
            Assert.Equal("2", iniset.inifile("readpart", file, "MDBsettings", "EndEvent", "1"))
            ' The key "time" exists only under [time], so this lookup in MDBsettings returns the
            ' default.
            Assert.Equal("0", iniset.inifile("readpart", file, "MDBsettings", "time", "0"))
            iniset.inifile("delall", file, "MDBsettings", "", "")
            Assert.Equal("1", iniset.inifile("readpart", file, "MDBsettings", "EndEvent", "1"))
            ' Only the untouched section survives, written as exactly these two lines.
            Assert.Equal({"[time]", "time=1500"}, IO.File.ReadAllLines(file))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class
