<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Makes a game folder the way the game lays it out: the .exe and data\ArmsImage.pbm.</summary>
Module Game
    Public Const Entry2 As Integer = &H8F0CC, Exp2 As Integer = &H9366C + 8

    ' Entry 2: Damage 7, ofHits 3, Range 300 (bytes 44 and 1), Flags IgnoreSolid and PierceBlocks,
    ' EXP 4660. The strip is white but for x 48 to 63, which is red.
    Public Function MakeGame() As String
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(dir, "data"))
        Dim fb(&H9366C + 4 * 46 - 1) As Byte
        fb(Entry2) = 7 : fb(Entry2 + 1) = 3 : fb(Entry2 + 4) = 44 : fb(Entry2 + 5) = 1 : fb(Entry2 + 8) = 68
        fb(Exp2) = &H34 : fb(Exp2 + 1) = &H12
        File.WriteAllBytes(Path.Combine(dir, "game.exe"), fb)
        Using strip As New Bitmap(256, 16), g = Graphics.FromImage(strip)
            g.Clear(Color.White)
            g.FillRectangle(Brushes.Red, 48, 0, 16, 16)
            strip.Save(Path.Combine(dir, "data", "ArmsImage.pbm"), Imaging.ImageFormat.Bmp)
        End Using
        Return Path.Combine(dir, "game.exe")
    End Function

    ''' <summary>Remembers the game in settings.txt and starts the main window as the program does.</summary>
    Public Function StartWith(exe As String) As Form1
        SettingPath = Path.Combine(Path.GetDirectoryName(exe), "settings.txt")
        File.WriteAllText(SettingPath, "[Path]" & exe)
        Dim form = Global.kaizoya.My.MyProject.Forms.Form1
        form.Show()
        Return form
    End Function
End Module
