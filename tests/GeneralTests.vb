''' <summary>
''' Checks the module-level routines without the form: the settings line in Shift_JIS, GetEncStr,
''' the records and 16-pixel tiles that Loadall reads, its use of an existing bitmap, and SaveAll's
''' byte split and backup. They share Exepath, SettingPath, ArmsStr and ArmsTile, which is why
''' Game.vb turns off parallel runs.
''' </summary>
Public Class GeneralTests
    <Fact>
    Public Sub The_chosen_exe_is_remembered_in_Shift_JIS()
        SettingPath = Path.GetTempFileName()
        ' Japanese text and brackets inside the value check that both survive the round trip.
        Exepath = "C:\ゲーム\武器[1].exe"
        Makesetting()
        Assert.Equal("[Path]C:\ゲーム\武器[1].exe", Text.Encoding.GetEncoding("Shift_JIS").GetString(File.ReadAllBytes(SettingPath)).TrimEnd())
        ' Cleared so the next assert proves Readsetting set it.
        Exepath = ""
        Readsetting()
        Assert.Equal("C:\ゲーム\武器[1].exe", Exepath)
    End Sub

    <Fact>
    Public Sub GetEncStr_splits_at_the_delimiters_and_a_line_without_them_changes_nothing()
        Dim val As String = Nothing
        Assert.Equal("Path", GetEncStr("[Path]C:\a", "[", "]", val))
        Assert.Equal("C:\a", val)
        SettingPath = Path.GetTempFileName()
        ' A line with no brackets must leave Exepath as it was.
        File.WriteAllText(SettingPath, "C:\b.exe")
        Exepath = "C:\a.exe"
        Readsetting()
        Assert.Equal("C:\a.exe", Exepath)
    End Sub

    <Fact>
    Public Sub Loadall_reads_the_records_and_cuts_the_tiles()
        Exepath = MakeGame()
        Loadall()
        Assert.Equal({7, 3, 300, 4660}, {ArmsStr(2).Damage, ArmsStr(2).ofHits, ArmsStr(2).Range, ArmsStr(2).EXP})
        Assert.Equal(weapon.Flagmember.IgnoreSolid Or weapon.Flagmember.PierceBlocks, ArmsStr(2).Flags)
        ' Tile 3 covers strip x 48 to 63; tile 2 ends at x 47 and tile 4 starts at 64, both white.
        Assert.Equal(Color.Red.ToArgb, ArmsTile(3).GetPixel(0, 0).ToArgb)
        Assert.Equal(Color.Red.ToArgb, ArmsTile(3).GetPixel(15, 15).ToArgb)
        Assert.Equal(Color.White.ToArgb, ArmsTile(2).GetPixel(15, 0).ToArgb)
        Assert.Equal(Color.White.ToArgb, ArmsTile(4).GetPixel(0, 0).ToArgb)
        Dim data = Path.Combine(Path.GetDirectoryName(Exepath), "data")
        ' Loading leaves no file in data other than the pbm.
        Assert.Equal({Path.Combine(data, "ArmsImage.pbm")}, Directory.GetFiles(data))
        File.WriteAllText(Path.Combine(data, "ArmsImage.pbm"), "damaged")
        ' A damaged pbm makes Loadall throw, still without leaving a file behind.
        Assert.ThrowsAny(Of ArgumentException)(Sub() Loadall())
        Assert.Equal({Path.Combine(data, "ArmsImage.pbm")}, Directory.GetFiles(data))
    End Sub

    <Fact>
    Public Sub An_existing_bmp_is_used_and_the_pbm_left_alone()
        Exepath = MakeGame()
        Dim data = Path.Combine(Path.GetDirectoryName(Exepath), "data")
        Using blue As New Bitmap(256, 16)
            ' Blue at strip x 48 shows up as the first pixel of tile 3 only if the bmp is used.
            blue.SetPixel(48, 0, Color.Blue)
            blue.Save(Path.Combine(data, "ArmsImage.bmp"), Imaging.ImageFormat.Bmp)
        End Using
        Loadall()
        Assert.Equal(Color.Blue.ToArgb, ArmsTile(3).GetPixel(0, 0).ToArgb)
        Assert.True(File.Exists(Path.Combine(data, "ArmsImage.pbm")))
    End Sub

    <Fact>
    Public Sub SaveAll_splits_values_into_bytes_and_replaces_the_bak()
        Exepath = MakeGame()
        LoadArmData()
        ArmsStr(2).Range = 255
        ArmsStr(2).EXP = 256
        SaveAll()
        Dim fb = File.ReadAllBytes(Exepath)
        ' 255 splits into 255, 0 and 256 into 0, 1, low byte first.
        Assert.Equal({255, 0, 0, 1}, {fb(Entry2 + 4), fb(Entry2 + 5), fb(Exp2), fb(Exp2 + 1)})
        ArmsStr(2).EXP = 65535
        SaveAll()
        ' The second save's .bak equals the first save's output, so the backup is replaced each
        ' time.
        Assert.Equal(fb, File.ReadAllBytes(Exepath & ".bak"))
        fb = File.ReadAllBytes(Exepath)
        Assert.Equal({255, 255}, {fb(Exp2), fb(Exp2 + 1)})
    End Sub
End Class
