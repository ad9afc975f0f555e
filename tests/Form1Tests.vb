''' <summary>
''' Drives the real form, started by StartWith on a fresh MakeGame folder, checking the grid after
''' start, the bytes a save writes and a save that validation refuses.
''' </summary>
Public Class Form1Tests
    <Fact>
    Public Sub Start_loads_the_remembered_game_and_shows_its_entries()
        Using form = StartWith(MakeGame())
            Assert.EndsWith("game.exe", form.Text)
            Assert.Equal(46, form.DataGridView1.RowCount)
            Dim row = form.DataGridView1.Rows(2)
            Assert.Equal({7, 3, 300, 4660}, {row.Cells("Damage").Value, row.Cells("ofHits").Value, row.Cells("Range").Value, row.Cells("EXP").Value})
            ' Columns 5 to 12 are the eight flag boxes; the two ticked ones are the fixture's two
            ' flags.
            Assert.Equal({False, False, True, False, False, False, True, False}, Enumerable.Range(5, 8).Select(Function(c) CBool(row.Cells(c).Value)))
            Assert.Same(ArmsTile(1), row.Cells("Icon").Value)
            ' Row 45 shares tile (45 + 2) \ 3 = 15.
            Assert.Same(ArmsTile(15), form.DataGridView1.Rows(45).Cells("Icon").Value)
        End Using
    End Sub

    <Fact>
    Public Sub 保存_writes_the_grid_into_the_exe_after_a_backup()
        Dim exe = MakeGame()
        Dim before = File.ReadAllBytes(exe)
        Using form = StartWith(exe)
            Dim row = form.DataGridView1.Rows(2)
            row.Cells("Damage").Value = 9
            row.Cells("Range").Value = 300
            ' Ticking OxO1 turns flag byte 68 into 69.
            row.Cells("OxO1").Value = True
            ' EXP goes through the editor, so only the save's EndEdit commits it; 1000 is written
            ' low byte first as 232, 3.
            Type(form, row.Cells("EXP"), "1000")
            form.保存ToolStripMenuItem.PerformClick()
        End Using
        Dim fb = File.ReadAllBytes(exe)
        ' Range 300 is 44 + 1 × 256; ofHits keeps its 3.
        Assert.Equal({9, 3, 44, 1, 69}, {fb(Entry2), fb(Entry2 + 1), fb(Entry2 + 4), fb(Entry2 + 5), fb(Entry2 + 8)})
        Assert.Equal({232, 3}, {fb(Exp2), fb(Exp2 + 1)})
        Assert.Equal(before, File.ReadAllBytes(exe & ".bak"))
    End Sub

    <Fact>
    Public Sub A_value_out_of_range_stays_in_edit_and_nothing_is_saved()
        Dim exe = MakeGame()
        Using form = StartWith(exe)
            Type(form, form.DataGridView1.Rows(2).Cells("Damage"), "256")
            form.保存ToolStripMenuItem.PerformClick()
            ' Cancelled validation leaves the cell in edit, and the missing .bak shows SaveAll
            ' never ran.
            Assert.True(form.DataGridView1.IsCurrentCellInEditMode)
        End Using
        Assert.False(File.Exists(exe & ".bak"))
    End Sub

    ''' <summary>
    ''' Puts text in the editor without committing it, so validation waits for the next EndEdit.
    ''' </summary>
    Private Sub Type(form As Form1, cell As Windows.Forms.DataGridViewCell, text As String)
        form.DataGridView1.CurrentCell = cell
        form.DataGridView1.BeginEdit(True)
        form.DataGridView1.EditingControl.Text = text
    End Sub
End Class
