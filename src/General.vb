''' <summary>
''' Edits a weapon table stored inside a binary file. Readsetting restores the target file path from
''' a Shift_JIS settings file. Loadall loads a weapon image strip, cuts it into 16 tiles and reads
''' 46 weapon records from fixed byte offsets into ArmsStr. SaveAll writes ArmsStr back to the same
''' offsets after saving a .bak copy. All routines share module-level state, so Exepath must be set
''' before Loadall or SaveAll, and TilesetLoad must run before TileDivide.
''' </summary>
Module General
    Public SettingPath As String = My.Application.Info.DirectoryPath & "\settings.txt"
    Public Exepath As String = ""

    Public ArmsImage As Bitmap
    Public ArmsTile(15) As Bitmap

    ''' <summary>
    ''' Upper bound 45 gives 46 entries, and the load and save loops walk all of them.
    ''' </summary>
    Public ArmsStr(45) As weapon

    Structure weapon
        Enum Flagmember As Byte
            Null = 0
            OxO1 = 1
            OxO2 = 2
            IgnoreSolid = 4
            NoDestroySolid = 8
            Ox10 = 16
            BreakBlocks = 32
            PierceBlocks = 64
            Ox80 = 128
        End Enum
        Dim Damage As Integer
        Dim ofHits As Integer
        Dim Range As Integer
        Public Flags As Flagmember
        Dim EXP As Integer
    End Structure

    Public Sub Makesetting()
        Dim stw As New System.IO.StreamWriter(SettingPath, False, System.Text.Encoding.GetEncoding("Shift_JIS"))
        stw.WriteLine("[Path]" & Exepath)
        stw.Close()
        stw.Dispose()
    End Sub
    ''' <summary>
    ''' Every line is parsed with GetEncStr and only the name "Path" is used, so a later Path line
    ''' overrides an earlier one.
    ''' </summary>
    Public Sub Readsetting()
        Dim str As String
        Dim sr As New System.IO.StreamReader(SettingPath, System.Text.Encoding.GetEncoding("Shift_JIS"))

        While sr.EndOfStream = False
            str = sr.ReadLine()
            Dim va As String = Nothing
            Select Case GetEncStr(str, "[", "]", va)
                Case "Path"
                    Exepath = va
            End Select
        End While
        sr.Close()
    End Sub
    Public Function GetEncStr(str As String, StartStr As String, Endstr As String, ByRef val As String) As String
        Dim StartFlag As Boolean = False, EndFlag As Boolean = False
        Dim buf As String = Nothing
        val = Nothing
        ' Delimiters never go into the name; after the first Endstr every character goes into val.
        ' "[Path]C:\a[1]" returns "Path" with val "C:\a[1]".
        For i = 0 To str.Length - 1
            ' Once EndFlag is set, later delimiter characters fall through to the value branch
            ' instead of toggling flags.
            If str.Substring(i, 1) = StartStr AndAlso EndFlag = False Then
                StartFlag = True
            ElseIf str.Substring(i, 1) = Endstr AndAlso EndFlag = False Then
                EndFlag = True
            Else
                If EndFlag = True Then
                    val = val & str.Substring(i, 1)
                ElseIf StartFlag = True Then
                    buf = buf & str.Substring(i, 1)
                End If
            End If
        Next
        ' Returns Nothing when StartStr never appears, which matches no Case in Readsetting.
        Return buf
    End Function

    ''' <summary>
    ''' Order matters because TileDivide reads the ArmsImage that TilesetLoad sets.
    ''' </summary>
    Public Sub Loadall()
        Form1.Text = My.Application.Info.Title & "：読み込み中"
        TilesetLoad()
        TileDivide()
        LoadArmData()
        Form1.Refresh()
        Form1.Text = My.Application.Info.Title & "：編集中" & System.IO.Path.GetFileName(Exepath)
    End Sub
    Public Sub LoadArmData()
        Dim fb As Byte() = My.Computer.FileSystem.ReadAllBytes(Exepath)
        Dim damoffset As Integer = &H8F074
        Dim expoffset As Integer = &H9366C
        Dim tmp As Integer
        For i = 0 To ArmsStr.Length - 1
            ' Records are &H2C bytes apart, so for i = 2 the record starts at &H8F074 + &H58 =
            ' &H8F0CC.
            tmp = damoffset + &H2C * i
            ArmsStr(i).Damage = fb(tmp)
            ArmsStr(i).ofHits = fb(tmp + &H1)
            ' Range is two bytes, low byte first, so bytes 44 and 1 give 44 + 256 = 300.
            ArmsStr(i).Range = fb(tmp + &H4) + fb(tmp + &H5) * 256I
            ArmsStr(i).Flags = fb(tmp + &H8)

            tmp = expoffset + &H4 * i
            ArmsStr(i).EXP = fb(tmp) + fb(tmp + &H1) * 256I
        Next

    End Sub
    Public Function SaveAll() As Boolean
        Dim fb As Byte() = My.Computer.FileSystem.ReadAllBytes(Exepath)
        ' The backup holds the file as it was before this save and is overwritten on each save.
        My.Computer.FileSystem.WriteAllBytes(Exepath & ".bak", fb, False)
        Dim damoffset As Integer = &H8F074
        Dim expoffset As Integer = &H9366C
        Dim tmp As Integer
        For i = 0 To ArmsStr.Length - 1
            tmp = damoffset + &H2C * i
            fb(tmp) = ArmsStr(i).Damage
            fb(tmp + &H1) = ArmsStr(i).ofHits

            ' Splits Range into low and high bytes, the reverse of LoadArmData: 300 gives a high
            ' byte of 1 and a low byte of 300 - 256 = 44.
            If ArmsStr(i).Range > 255 Then
                fb(tmp + &H5) = Math.Floor(ArmsStr(i).Range / 256)
                fb(tmp + &H4) = ArmsStr(i).Range - fb(tmp + &H5) * 256
            Else
                fb(tmp + &H5) = 0
                fb(tmp + &H4) = ArmsStr(i).Range
            End If
            fb(tmp + &H8) = ArmsStr(i).Flags

            tmp = expoffset + &H4 * i
            If ArmsStr(i).EXP > 255 Then
                fb(tmp + &H1) = Math.Floor(ArmsStr(i).EXP / 256)
                fb(tmp) = ArmsStr(i).EXP - fb(tmp + &H1) * 256
            Else
                fb(tmp + &H1) = 0
                fb(tmp) = ArmsStr(i).EXP
            End If
            ' Reads EXP back from the two bytes just written, so ArmsStr holds the value now
            ' stored in the file.
            ArmsStr(i).EXP = fb(tmp) + fb(tmp + &H1) * 256I
        Next

        My.Computer.FileSystem.WriteAllBytes(Exepath, fb, False)
        Return True
    End Function

    Private Sub TileDivide()
        For i = 0 To ArmsTile.Length - 1
            Dim memimg As New Bitmap(16, 16)
            Dim g As Graphics = Graphics.FromImage(memimg)
            ' Tiles lie side by side in one row, so tile 3 is copied from x = 48 to 63.
            Dim srcRect As New Rectangle(i * 16, 0, 16, 16)
            Dim destRect As New Rectangle(0, 0, 16, 16)
            g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
            g.Clear(Color.White)
            g.DrawImage(ArmsImage, destRect, srcRect, GraphicsUnit.Pixel)
            ' A clone is kept because memimg is disposed right after.
            ArmsTile(i) = CType(memimg.Clone, Bitmap)
            g.Dispose()
            memimg.Dispose()
        Next
    End Sub
    Private Function TilesetLoad() As Boolean
        Dim filepath = IO.Path.GetDirectoryName(Exepath) & "\data\ArmsImage.pbm"
        Dim tmpfilename = IO.Path.ChangeExtension(filepath, "bmp")
        ' When the .bmp is absent, the .pbm is renamed to .bmp for loading. The Finally block
        ' renames it back even if loading throws.
        If IO.File.Exists(tmpfilename) = False Then
            IO.File.Move(filepath, tmpfilename)
            Try
                ArmsImage = CType(CreateImage(tmpfilename), Bitmap)
            Finally
                IO.File.Move(tmpfilename, filepath)
            End Try

            Return True
        End If

        ' An existing .bmp is loaded directly, and the .pbm is left untouched.
        ArmsImage = CType(CreateImage(tmpfilename), Bitmap)
        Return True
    End Function

    Public Function CreateImage(ByVal fileName As String) As Image
        'FileStreamオブジェクトを作成する
        Dim fs As New System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Try
            'Imageオブジェクトを作成し、FileStreamを閉じても使えるよう複製する
            Dim src As Image = Image.FromStream(fs)
            Dim img As Image = New Bitmap(src)
            ' After copying into img, the source image is no longer needed, so only the copy is
            ' returned.
            src.Dispose()
            Return img
        Finally
            'FileStreamを閉じる
            fs.Close()
        End Try
    End Function

End Module
