''' <summary>
''' Shows each entry as a grid row of icon, four numbers and flag boxes, and writes edits back. On
''' load the settings are read before Exepath is checked, so a remembered game opens at once;
''' opening a file stores its path, then loads and shows. Saving copies each row into ArmsStr at the
''' same index, which holds because ShowArms adds one row per entry in order, then calls SaveAll and
''' redraws.
''' </summary>
Public Class Form1
    Private ReadOnly NumberColumns As String() = {"Damage", "ofHits", "Range", "EXP"}
    ' Damage and ofHits take one byte each, Range and EXP two.
    Private ReadOnly NumberMax As Integer() = {255, 255, 65535, 65535}
    ''' <summary>
    ''' Both ShowArms and the save handler walk this one array, so each box column stays paired with
    ''' the same bit.
    ''' </summary>
    Private ReadOnly FlagColumns As weapon.Flagmember() = [Enum].GetValues(GetType(weapon.Flagmember)).Cast(Of weapon.Flagmember).Where(Function(f) f <> weapon.Flagmember.Null).ToArray

    ''' <summary>
    ''' Columns are added icon, numbers, flags: the order in which ShowArms lists each row's cell
    ''' values.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        DataGridView1.Columns.Add(New DataGridViewImageColumn With {.Name = "Icon"})
        For Each n In NumberColumns
            DataGridView1.Columns.Add(n, n)
        Next
        For Each f In FlagColumns
            DataGridView1.Columns.Add(New DataGridViewCheckBoxColumn With {.Name = f.ToString, .HeaderText = f.ToString})
        Next
        If IO.File.Exists(SettingPath) Then Readsetting()
        If IO.File.Exists(Exepath) Then
            Loadall()
            ShowArms()
        End If
    End Sub

    Private Sub 開くToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 開くToolStripMenuItem.Click
        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then Return
        Exepath = OpenFileDialog1.FileName
        ' The path is stored before loading, so it is kept even if Loadall throws.
        Makesetting()
        Loadall()
        ShowArms()
    End Sub

    Private Sub 保存ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 保存ToolStripMenuItem.Click
        ' EndEdit fails when validation cancels, so an out-of-range cell stops the save before
        ' anything is written.
        If Not DataGridView1.EndEdit() Then Return
        For Each row As DataGridViewRow In DataGridView1.Rows
            With ArmsStr(row.Index)
                .Damage = row.Cells("Damage").Value
                .ofHits = row.Cells("ofHits").Value
                .Range = row.Cells("Range").Value
                .EXP = row.Cells("EXP").Value
                ' Flags restart from Null so an unticked box clears its bit.
                .Flags = weapon.Flagmember.Null
                For Each f In FlagColumns
                    If row.Cells(f.ToString).Value Then .Flags = .Flags Or f
                Next
            End With
        Next
        SaveAll()
        ShowArms()
    End Sub

    ''' <summary>One row an entry. Entry 0 has tile 0; after it the entries come in threes, one tile each.</summary>
    Private Sub ShowArms()
        DataGridView1.Rows.Clear()
        For i = 0 To ArmsStr.Length - 1
            ' The tile index is (i + 2) \ 3: entry 2 gives 4 \ 3 = 1, and entry 45 gives 47 \ 3 =
            ' 15.
            Dim cells As New List(Of Object) From {ArmsTile((i + 2) \ 3), ArmsStr(i).Damage, ArmsStr(i).ofHits, ArmsStr(i).Range, ArmsStr(i).EXP}
            For Each f In FlagColumns
                cells.Add((ArmsStr(i).Flags And f) <> 0)
            Next
            DataGridView1.Rows.Add(cells.ToArray)
        Next
        保存ToolStripMenuItem.Enabled = True
    End Sub

    ' A number cell takes a whole number that its bytes can hold; anything else keeps the cell in edit.
    Private Sub DataGridView1_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles DataGridView1.CellValidating
        Dim n = Array.IndexOf(NumberColumns, DataGridView1.Columns(e.ColumnIndex).Name)
        Dim v As Integer
        ' For Damage, 256, -1, 1.5 or an empty cell each fail and keep the edit open.
        If n >= 0 Then e.Cancel = Not (Integer.TryParse(e.FormattedValue, v) AndAlso v >= 0 AndAlso v <= NumberMax(n))
    End Sub
End Class
