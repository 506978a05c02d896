Imports grid4v41

' One test for each job of grid4v41 (../shared/JOBS.md), then the error paths they rest on.
Module GridTests
    ''' <summary>
    ''' Two square regions side by side sharing one edge, {0} points along each edge: region 1 is
    ''' x 0 to 10, region 2 is x 10 to 20, both y 0 to 10.
    ''' </summary>
    Const TwoRegions As String = "Two regions,2,13,1
1,0,0
2,5,0
3,10,0
4,10,5
5,10,10
6,5,10
7,0,10
8,0,5
9,15,0
10,20,0
11,20,5
12,20,10
13,15,10
1,0,2,0,0
2,0,0,0,1
1,1,{0},{0},1,2,3,4,5,6,7,8
2,1,{0},{0},3,9,10,11,12,13,5,4
1,210000,0.3,1
"

    ''' <summary>
    ''' Scratch folder under the system temp directory; Csv creates it when needed and overwrites
    ''' files in it, so every test writes into the same place.
    ''' </summary>
    ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "grid4v41-tests")
    ''' <summary>
    ''' Fem deletes this file before each run and reads it back afterwards, so the main window must
    ''' write it beside the test executable.
    ''' </summary>
    ReadOnly FemFile As String = Path.Combine(Application.StartupPath, "isop4meshresult.tmp")

    ''' <summary>
    ''' Writes text to the named file in Folder, creating the folder first, and returns the full
    ''' path for a file dialog to take.
    ''' </summary>
    Function Csv(name As String, text As String) As String
        Directory.CreateDirectory(Folder)
        Dim file = Path.Combine(Folder, name)
        IO.File.WriteAllText(file, text)
        Return file
    End Function

    Function Shown() As Form1
        ' Pumping 300 ms after Show lets the window appear and handle its first messages before a
        ' test clicks, types or takes a picture of it.
        Dim f As New Form1()
        f.Show()
        Pump(300)
        Return f
    End Function

    ''' <summary>A main window with the two-region model, n points an edge, opened through ファイル > 開く.</summary>
    Function Opened(Optional n As Integer = 3) As Form1
        Dim f = Shown()
        Open(f, n)
        Return f
    End Function

    Sub Open(f As Form1, Optional n As Integer = 3)
        ' The model is formatted with n points per edge and saved as model.csv, and the open
        ' dialog is answered with that path; any later dialog gets its first button.
        Click(f, "開くToolStripMenuItem", Choose(Csv("model.csv", String.Format(TwoRegions, n))))
    End Sub

    Function Meshed(Optional n As Integer = 3) As Form1
        Dim f = Opened(n)
        ' No replies are given, so any confirmation that meshing asks for is answered with its
        ' first button.
        Click(f, "メッシュ分割ToolStripMenuItem")
        Return f
    End Function

    Function Status(f As Form) As String
        ' Trimmed text of the first status strip item, where meshing reports its node and element
        ' counts.
        Return Find(Of StatusStrip)(f, "StatusStrip1").Items(0).Text.Trim()
    End Function

    ''' <summary>The rows of the form's grid of that name, cells joined by commas and rows by "; ".</summary>
    Function Cells(form As Form, name As String) As String
        ' The new-row placeholder is skipped, so an empty grid gives an empty string; each value
        ' joins through its string form.
        Return String.Join("; ", Find(Of DataGridView)(form, name).Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                           Select(Function(r) String.Join(",", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value))))
    End Function

    ''' <summary>Checks that the five data grids of form hold the same rows as those of other.</summary>
    Sub SameGrids(form As Form, other As Form)
        ' Stops at the first grid that differs, and the message shows this form's rows of that
        ' grid.
        For Each grid In {"dgvBasic", "dgvNodes", "dgvRegionConn", "dgvRegion", "dgvMaterial"}
            Check(Cells(form, grid) = Cells(other, grid), grid & ": " & Cells(form, grid))
        Next
    End Sub

    ''' <summary>Types text into the cell as a user does: makes it current, edits it and ends the edit.</summary>
    Sub Enter(cell As DataGridViewCell, text As String)
        Dim grid = cell.DataGridView
        ' Making the cell current and calling BeginEdit(True) opens its editing control; EndEdit
        ' then commits the text through the grid, so its cell-change handlers run as they do after
        ' typing.
        grid.CurrentCell = cell
        grid.BeginEdit(True)
        grid.EditingControl.Text = text
        grid.EndEdit()
    End Sub

    ''' <summary>
    ''' The child process of the 終了 test: clicks 終了, which should end the process, or with cut
    ''' types into a cell and presses Ctrl+X, which should cut the text and end nothing.
    ''' </summary>
    Public Function QuitChild(cut As Boolean) As Integer
        If cut Then
            ' Shortcut keys are handled by the loop of Application.Run, not by Pump, so a timer sends
            ' the keys without pumping and looks at the cell a tick later.
            Dim f As New Form1()
            Dim grid = Find(Of DataGridView)(f, "dgvBasic")
            ' Counts timer ticks: the first clicks the middle of dgvBasic's first cell and types
            ' 12, the second selects all and cuts, and the third prints what the cell then holds
            ' and closes the window.
            Dim tick = 0
            Dim t As New Timer With {.Interval = 1000}
            AddHandler t.Tick, Sub()
                                   tick += 1
                                   If tick = 1 Then
                                       Dim cell = grid.GetCellDisplayRectangle(0, 0, False)
                                       ' At turns the cell's middle into screen coordinates, and
                                       ' WaitForExit holds the tick until xdotool has sent all its
                                       ' input.
                                       Process.Start("xdotool", "mousemove " & At(grid, cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2) & " click 1 type 12").WaitForExit()
                                   ElseIf tick = 2 Then
                                       Process.Start("xdotool", "key ctrl+a ctrl+x").WaitForExit()
                                   Else
                                       Console.WriteLine("still running [" & CStr(grid.Rows(0).Cells(0).EditedFormattedValue) & "]")
                                       f.Close()
                                   End If
                               End Sub
            t.Start()
            ' Returns only when the window closes; the 3 then tells QuitEndsTheProgram that the
            ' process outlived the cut, and the printed text shows whether the cell was emptied.
            Application.Run(f)
            Return 3
        End If
        ' Without cut, 終了 must end the process before anything is printed, so the parent sees no
        ' output and exit code 0.
        Click(Shown(), "終了ToolStripMenuItem")
        Console.WriteLine("still running")
        Return 3
    End Function

    Public Sub StartShowsMenusAndTabs()
        ' Launches the exe as its own process to see a window with that title, then builds one in
        ' this process to read its menus, tabs and columns.
        StartsWindow("grid4v41.exe", "^Grid4v41$")
        Dim f = Shown()
        Check(String.Join(",", f.MainMenuStrip.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text)) =
              "ファイル(F),メッシュ(M),変位拘束(C),荷重(L),表示(D),FEM,Ver表示(O)", "menu")
        Check(String.Join(",", Find(Of TabControl)(f, "TabControl1").TabPages.Cast(Of TabPage)().Select(Function(t) t.Text)) =
              "基本データ,節点データ,領域接続データ,領域分割データ,材料データ", "tabs")
        Dim columns = String.Join(",", Find(Of DataGridView)(f, "dgvRegion").Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.Name))
        Check(columns = "RegionNo,MaterialNo,NRows,NCols,Ndn1,Ndn2,Ndn3,Ndn4,Ndn5,Ndn6,Ndn7,Ndn8", columns)
    End Sub

    Public Sub OpenFillsGridsAndDrawsRegions()
        Dim f = Opened()
        Check(Cells(f, "dgvBasic") = "2,13,1", Cells(f, "dgvBasic"))
        Dim nodes = Cells(f, "dgvNodes")
        Check(nodes.StartsWith("1,0,0; 2,5,0;") AndAlso nodes.EndsWith("; 13,15,10"), nodes)
        Check(Cells(f, "dgvRegionConn") = "1,0,2,0,0; 2,0,0,0,1", Cells(f, "dgvRegionConn"))
        ' With the default n of 3, both division columns of each region row hold 3, filled in from
        ' the {0} fields of the model.
        Check(Cells(f, "dgvRegion") = "1,1,3,3,1,2,3,4,5,6,7,8; 2,1,3,3,3,9,10,11,12,13,5,4", Cells(f, "dgvRegion"))
        Check(Cells(f, "dgvMaterial") = "1,210000,0.3,1", Cells(f, "dgvMaterial"))
        ' The ink box must be wide as well as tall, since the two squares together span 20 by 10
        ' units; a blank drawing gives Rectangle.Empty and fails.
        Dim drawn = Ink(Shot(Drawing(f)))
        Check(drawn.Width > 100 AndAlso drawn.Height > 50, "regions not drawn: " & drawn.ToString())
    End Sub

    Function Drawing(f As Form) As PictureBox
        Return Find(Of PictureBox)(f, "PictureBox1")
    End Function

    ''' <summary>Right-drags a box round the whole drawing, answering the dialogs that follow.</summary>
    Sub SelectAll(f As Form, ParamArray replies As Action(Of Form)())
        Dim pb = Drawing(f)
        ' Button 3 is the right button; the box runs from 10 pixels inside the top left corner to
        ' 10 pixels inside the bottom right.
        Answering(Sub() Drag(pb, 3, 10, 10, pb.Width - 10, pb.Height - 10), replies)
    End Sub

    ''' <summary>Ends the isop41 processes that are not among those running before.</summary>
    Sub EndIsop41(before As List(Of Integer))
        ' Only processes that appeared after before was taken are killed, so isop41 instances that
        ' were already running survive.
        For Each id In Isop41Processes().Except(before)
            Try
                Process.GetProcessById(id).Kill()
            Catch ex As Exception ' it ended meanwhile
            End Try
        Next
    End Sub

    Function Isop41Processes() As List(Of Integer)
        Dim found As New List(Of Integer)
        ' Each numeric directory under /proc is a running process, and any whose cmdline file
        ' mentions isop41.exe is counted.
        For Each entry In Directory.GetDirectories("/proc")
            Dim id As Integer
            If Integer.TryParse(Path.GetFileName(entry), id) Then
                Try
                    If File.ReadAllText(entry & "/cmdline").Contains("isop41.exe") Then found.Add(id)
                Catch ex As Exception ' the process ended meanwhile
                End Try
            End If
        Next
        Return found
    End Function

    ''' <summary>
    ''' Clicks FEM > 実行, checks that it started isop41.exe and ends that process, and returns the
    ''' fields of each line written to isop4meshresult.tmp.
    ''' </summary>
    Function Fem(f As Form) As String()()
        ' Deleting the file first keeps a result left by an earlier test from passing as this
        ' run's output.
        File.Delete(FemFile)
        Dim before = Isop41Processes()
        ' The 保存 item must both write the file and launch isop41.exe; the launch is awaited for up
        ' to 10 seconds before the new process is killed.
        Click(f, "保存ToolStripMenuItem")
        Check(Pump(Function() Isop41Processes().Except(before).Any(), 10000), "isop41.exe was not started")
        EndIsop41(before)
        ' Each line becomes its comma-separated fields, trimmed, with empty fields dropped, so a
        ' trailing comma leaves no blank entry.
        Return File.ReadAllLines(FemFile).Select(Function(l) l.Split(","c).Select(Function(x) x.Trim()).Where(Function(x) x <> "").ToArray()).ToArray()
    End Function

    ''' <summary>
    ''' The records of one section of a written FEM file, each as its fields joined by commas. The
    ''' header counts the sections: 0 nodes, 1 materials, 2 elements, 3 constraints, 4 loads.
    ''' </summary>
    Function Section(fem As String()(), number As Integer) As String()
        ' Example: with header 15,1,8,0,0, section 2 skips 1+15+1 = 17 lines and takes the 8
        ' element lines; a section whose count is 0 gives an empty array.
        Dim counts = fem(0).Select(Function(x) CInt(x)).ToArray()
        Return fem.Skip(1 + counts.Take(number).Sum()).Take(counts(number)).Select(Function(r) String.Join(",", r)).ToArray()
    End Function

    Public Sub ConstraintValuesReachFemFile()
        Dim f = Meshed()
        Click(f, "Xy方向変位同時拘束ToolStripMenuItem")
        ' The first dialog lists the selected nodes and takes OK; the next two input boxes take
        ' the values 0.25 and 0.
        SelectAll(f, Press("OK"), Type("0.25"), Type("0"))
        Check(Seen(0).StartsWith("選択された節点番号：") AndAlso Seen(0).Contains("15"), Seen(0))
        Dim records = Section(Fem(f), 3)
        ' All 15 nodes must have a constraint record ending in 1, 0.25, 1, 0.
        Check(records.Length = 15 AndAlso records.All(Function(r) r.EndsWith(",1,0.25,1,0")), String.Join(" | ", records))
    End Sub

    Public Sub DrawingPansAndZooms()
        Dim f = Meshed()
        Dim pb = Drawing(f)
        ' Ink box of the unpanned mesh; its middle is where the left-button drag starts.
        Dim before = Ink(Shot(pb))
        Dim x = before.X + before.Width \ 2, y = before.Y + before.Height \ 2
        Drag(pb, 1, x, y, x - 30, y + 20)
        Dim panned = Ink(Shot(pb))
        ' The pan must move the ink by exactly the drag, 30 left and 20 down, without changing its
        ' size.
        Check(panned.Size = before.Size AndAlso panned.X - before.X = -30 AndAlso panned.Y - before.Y = 20, before.ToString() & " -> " & panned.ToString())
        ' One wheel step enlarges by 1.1 about the pointer, here the middle of the mesh.
        x -= 30 : y += 20
        ' Moves to the new middle and clicks the left button there, then sends button 4, which X
        ' reports as one wheel step up.
        Xdo("mousemove", At(pb, x, y), "click", "1", "click", "4")
        Dim zoomed = Ink(Shot(pb))
        ' Both sides must grow by 1.1 within 0.02, and the ink's middle must stay within 3 pixels
        ' of the pointer.
        Check(Math.Abs(zoomed.Width / panned.Width - 1.1) < 0.02 AndAlso Math.Abs(zoomed.Height / panned.Height - 1.1) < 0.02 AndAlso
              Math.Abs(zoomed.X + zoomed.Width / 2 - x) < 3 AndAlso Math.Abs(zoomed.Y + zoomed.Height / 2 - y) < 3,
              panned.ToString() & " -> " & zoomed.ToString())
    End Sub

    ''' <summary>A main window with the two-region model typed into its five grids.</summary>
    Function Typed(Optional n As Integer = 3) As Form1
        Dim f = Shown()
        ' Splitting on line feeds with empty entries removed gives 19 rows: the title row, 13
        ' nodes, 2 connections, 2 regions and 1 material.
        Dim rows = String.Format(TwoRegions, n).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Split(","c)).ToArray()
        ' Skip(1) drops the title field, leaving 2,13,1 for the basic grid.
        Find(Of DataGridView)(f, "dgvBasic").Rows.Add(rows(0).Skip(1).ToArray())
        ' Each tuple names a grid, the index of its first row in rows, and its row count; Rows.Add
        ' puts the fields into the cells in column order.
        For Each part In {("dgvNodes", 1, 13), ("dgvRegionConn", 14, 2), ("dgvRegion", 16, 2), ("dgvMaterial", 18, 1)}
            For Each r In rows.Skip(part.Item2).Take(part.Item3)
                Find(Of DataGridView)(f, part.Item1).Rows.Add(r)
            Next
        Next
        Return f
    End Function

    Function Has(b As Bitmap, matches As Func(Of Color, Boolean)) As Boolean
        ' True when at least one pixel matches, because Ink returns Rectangle.Empty only when none
        ' does.
        Return Ink(b, matches) <> Rectangle.Empty
    End Function

    Function Blue(c As Color) As Boolean
        ' Only strong single-channel colours pass, so black lines and grey edges, below 150 in
        ' every channel, match neither Blue nor Red.
        Return c.B > 150 AndAlso c.R < 150 AndAlso c.G < 150
    End Function

    Function Red(c As Color) As Boolean
        Return c.R > 150 AndAlso c.G < 150 AndAlso c.B < 150
    End Function

    Public Sub OpenRejectsBadNumbering()
        Dim model = String.Format(TwoRegions, 3)
        ' Each case swaps one substring of the good model: node 2 is renumbered 3 so two nodes
        ' share a number, the material count becomes 32, or the one material is numbered 2.
        For Each bad In {({"2,5,0", "3,5,0"}, "データエラー  （粗節点番号） "),
                         ({"Two regions,2,13,1", "Two regions,2,13,32"}, "材料数エラー （材料数 =< 30 ） "),
                         ({"1,210000", "2,210000"}, "データエラー  （材料データ） ")}
            Click(Shown(), "開くToolStripMenuItem", Choose(Csv("bad.csv", model.Replace(bad.Item1(0), bad.Item1(1)))))
            ' Seen(0) is the open dialog answered by Choose, so each case must show exactly its
            ' one error message after it.
            Check(Seen.Skip(1).SequenceEqual({bad.Item2}), String.Join(" | ", Seen))
        Next
    End Sub

    Public Sub ExportReadsBackIntoTheSameGrids()
        Dim f = Opened()
        Dim file = Path.Combine(Folder, "export.csv")
        ' The save dialog takes the path, and the confirmation must be the last message seen.
        Click(f, "出力ToolStripMenuItem", Choose(file))
        Check(Seen.Last() = "すべてのデータをまとめて CSV に出力しました。", String.Join(" | ", Seen))
        Dim g = Shown()
        ' A fresh window that opens the export must show the same rows in all five grids as the
        ' window that wrote it.
        Click(g, "開くToolStripMenuItem", Choose(file))
        SameGrids(g, f)
    End Sub

    Public Sub OpenAfterTypingKeepsTheFileRows()
        Dim f = Shown()
        ' Each grid is left as typing a row cell by cell with Tab leaves it: its current cell in its new row.
        For Each entry In {("dgvBasic", "1,8,1"), ("dgvNodes", "1,0,0"), ("dgvRegionConn", "1,0,0,0,0"),
                           ("dgvRegion", "1,1,3,3,1,2,3,4,5,6,7,8"), ("dgvMaterial", "1,210000,0.3,1")}
            Dim grid = Find(Of DataGridView)(f, entry.Item1)
            ' Selects the grid's tab so the grid is on screen while its cells are edited.
            Find(Of TabControl)(f, "TabControl1").SelectedTab = CType(grid.Parent, TabPage)
            Dim row = grid.NewRowIndex
            ' Pairs each value with its column index so the row is filled left to right.
            For Each cell In entry.Item2.Split(","c).Select(Function(value, column) (value, column))
                Enter(grid.Rows(row).Cells(cell.column), cell.value)
            Next
            grid.CurrentCell = grid.Rows(grid.NewRowIndex).Cells(0)
        Next
        Open(f)
        ' Opening must replace the typed rows, so the grids match a fresh window that opened the
        ' same file, and meshing gives the file's 15 nodes and 8 elements.
        SameGrids(f, Opened())
        Click(f, "メッシュ分割ToolStripMenuItem")
        Check(Status(f) = "節点数=15 , 要素数=8", Status(f))
    End Sub

    Public Sub QuitEndsTheProgram()
        ' Each run names the argument for the child, the output it must print and its exit code;
        ' Main passes the argument on to QuitChild.
        For Each run In {("quit", "", 0), ("cut", "still running []", 3)}
            Dim info As New ProcessStartInfo("mono", """" & Path.Combine(Application.StartupPath, "Tests.exe") & """ " & run.Item1) With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Using p = Process.Start(info)
                ' Reading starts before the wait, so the child cannot stall on a full output pipe
                ' during the parent's 60-second wait.
                Dim output = p.StandardOutput.ReadToEndAsync()
                Check(p.WaitForExit(60000), run.Item1 & ": the program did not end")
                Check(output.Result.Trim() = run.Item2 AndAlso p.ExitCode = run.Item3, run.Item1 & ": " & output.Result)
            End Using
        Next
    End Sub

    Public Sub MeshFromTypedGrids()
        Dim f = Typed()
        ' Meshing from typed grids asks exactly one confirmation question, which is answered Yes.
        Click(f, "メッシュ分割ToolStripMenuItem", Press("Yes"))
        Check(Seen.SequenceEqual({"領域図形正しいですか？"}), String.Join(" | ", Seen))
        ' 9 points in each region, the 3 on the shared edge counted once.
        Check(Status(f) = "節点数=15 , 要素数=8", Status(f))
        ' Mesh lines are looked for as pixels with high green and lower red.
        Check(Has(Shot(Drawing(f)), Function(c) c.R < 200 AndAlso c.G > 200), "the mesh is not drawn")
    End Sub

    Public Sub MeshStopsOnNoOrBadCell()
        Dim f = Typed()
        ' Answering No must bring a request to check the data and leave the status without counts.
        Click(f, "メッシュ分割ToolStripMenuItem", Press("No"))
        Check(Seen.SequenceEqual({"領域図形正しいですか？", "データを確認して下さい。"}), String.Join(" | ", Seen))
        Check(Not Status(f).Contains("節点数"), Status(f))
        f = Typed()
        ' A non-number in node 2's X cell must bring a read error and then a failure message,
        ' again leaving the status without counts.
        Find(Of DataGridView)(f, "dgvNodes").Rows(1).Cells("X").Value = "five"
        Click(f, "メッシュ分割ToolStripMenuItem")
        Check(Seen.Count = 2 AndAlso Seen(0).StartsWith("DGV読み込み中にエラー: ") AndAlso Seen(1) = "DGVデータの読み取りに失敗しました。", String.Join(" | ", Seen))
        Check(Not Status(f).Contains("節点数"), Status(f))
    End Sub

    Public Sub RenumberingNarrowsBandwidthAndKeepsElements()
        ' With five points an edge, each region has 25 nodes, and 25 + 25 − 5 shared gives 45;
        ' each region has 4 by 4 elements, so 32 in all.
        Dim written = Fem(Meshed(5))
        Dim xy = Section(written, 0).Select(Function(r) r.Split(","c)).ToDictionary(Function(r) CInt(r(0)), Function(r) New PointF(CSng(Double.Parse(r(1))), CSng(Double.Parse(r(2)))))
        ' Fields 1 to 4 of each element record are its corner node numbers.
        Dim elements = Section(written, 2).Select(Function(r) r.Split(","c).Skip(1).Take(4).Select(Function(x) CInt(x)).ToArray()).ToList()
        ' As generated, region 2's elements next to the shared edge span 25 node numbers.
        Dim width = elements.Max(Function(e) e.Max() - e.Min())
        ' The widest spread of node numbers in any one element must be at most 12 after
        ' renumbering.
        Check(xy.Count = 45 AndAlso elements.Count = 32 AndAlso width <= 12, "bandwidth " & width)
        ' Renumbered corners still name the corners of each 2.5 by 2.5 element, counter-clockwise.
        For Each e In elements
            ' Shoelace sum over the four corners; it is positive only when they run
            ' counter-clockwise, and 2.5 squared is 6.25.
            Dim area = Enumerable.Range(0, 4).Sum(Function(i) xy(e(i)).X * xy(e((i + 1) Mod 4)).Y - xy(e((i + 1) Mod 4)).X * xy(e(i)).Y) / 2
            Check(Math.Abs(area - 6.25) < 0.001, "element " & String.Join(",", e) & " area " & area)
        Next
    End Sub

    Public Sub MeshWithNodeAndElementNumbers()
        Dim f = Opened()
        ' This item meshes and numbers in one step; the blue and red pixels stand for the drawn
        ' node and element numbers.
        Click(f, "メッシュ分割節点番号表示ToolStripMenuItem")
        Check(Status(f) = "節点数=15 , 要素数=8", Status(f))
        Dim b = Shot(Drawing(f))
        Check(Has(b, AddressOf Blue) AndAlso Has(b, AddressOf Red), "node or element numbers are not drawn")
    End Sub

    Public Sub EditedDivisionsCarryAcrossSharedEdges()
        Dim f = Opened()
        Dim grid = Find(Of DataGridView)(f, "dgvRegion")
        ' Enter commits through the grid as typing does, so the grid's own handlers copy the
        ' shared-edge count to region 2.
        Enter(grid.Rows(0).Cells("NRows"), "5")
        Enter(grid.Rows(0).Cells("NCols"), "4")
        ' Rows run along the shared edge and reach region 2; columns do not.
        Check(CStr(grid.Rows(1).Cells("NRows").Value) = "5" AndAlso CStr(grid.Rows(1).Cells("NCols").Value) = "3", Cells(f, "dgvRegion"))
        Click(f, "メッシュ分割ToolStripMenuItem")
        ' Region 1 has 5 by 4 points and region 2 has 5 by 3, sharing 5: 20 + 15 − 5 = 30 nodes
        ' and 4×3 + 4×2 = 20 elements.
        Check(Status(f) = "節点数=30 , 要素数=20", Status(f))
    End Sub

    Public Sub ConstraintsAndLoadsByDirection()
        Dim f = Meshed()
        For Each pick In {("X方向変位拘束ToolStripMenuItem", "0.5"), ("Y方向変位拘束ToolStripMenuItem", "-0.125"),
                          ("X方向荷重ToolStripMenuItem", "3"), ("Y方向荷重ToolStripMenuItem", "4")}
            Click(f, pick.Item1)
            ' Each pick selects every node, confirms the node list and enters one value.
            SelectAll(f, Press("OK"), Type(pick.Item2))
        Next
        Dim written = Fem(f)
        Dim records = Section(written, 3)
        ' X and Y constraints set by separate picks end up in one record per node, and the two
        ' loads do the same.
        Check(records.Length = 15 AndAlso records.All(Function(r) r.EndsWith(",1,0.5,1,-0.125")), String.Join(" | ", records))
        records = Section(written, 4)
        Check(records.Length = 15 AndAlso records.All(Function(r) r.EndsWith(",3,4")), String.Join(" | ", records))
    End Sub

    Public Sub NonNumericValuesSetNothing()
        Dim f = Meshed()
        ' Each tuple gives the menu item, the values typed into its input boxes and the last
        ' message expected.
        For Each pick In {("X方向変位拘束ToolStripMenuItem", {"x"}, "数値が不正です"),
                          ("Xy方向変位同時拘束ToolStripMenuItem", {"0", "y"}, "いずれかの数値が不正です"),
                          ("Y方向荷重ToolStripMenuItem", {"y"}, "数値が不正です"),
                          ("Xy方向荷重ToolStripMenuItem", {"x", "0"}, "いずれかの数値が不正です")}
            Click(f, pick.Item1)
            SelectAll(f, {Press("OK")}.Concat(pick.Item2.Select(Function(v) Type(v))).ToArray())
            Check(Seen.Last() = pick.Item3, String.Join(" | ", Seen))
        Next
        Dim header = Fem(f)(0)
        ' Header fields 3 and 4 count constraints and loads; both must still be 0 after every
        ' rejected value.
        Check(header(3) = "0" AndAlso header(4) = "0", String.Join(",", header))
    End Sub

    Public Sub ClearConstraints()
        Dim f = Meshed()
        Click(f, "Xy方向変位同時拘束ToolStripMenuItem")
        SelectAll(f, Press("OK"), Type("1"), Type("2"))
        Click(f, "変位拘束全解除ToolStripMenuItem")
        Dim written = Fem(f)
        ' Clearing must bring the written constraint count to 0 and leave no red pixels in the
        ' drawing.
        Check(written(0)(3) = "0" AndAlso Not Has(Shot(Drawing(f)), AddressOf Red), String.Join(",", written(0)))
    End Sub

    Public Sub LoadsReachFemFileAndClear()
        Dim f = Meshed()
        ' Taken before any load is drawn, so the box below fits the bare mesh.
        Dim mesh = Ink(Shot(Drawing(f)))
        Click(f, "Xy方向荷重ToolStripMenuItem")
        SelectAll(f, Press("OK"), Type("10"), Type("-5"))
        Check(Has(Shot(Drawing(f)), AddressOf Blue), "no load arrows")
        Dim records = Section(Fem(f), 4)
        Check(records.Length = 15 AndAlso records.All(Function(r) r.EndsWith(",10,-5")), String.Join(" | ", records))
        ' Loads entered as 0 on the three nodes of the left edge leave the other twelve written.
        Click(f, "Xy方向荷重ToolStripMenuItem")
        ' The right-button box spans 10 pixels on either side of the mesh's left edge over its
        ' full height, so it takes in only the nodes at x = 0.
        Answering(Sub() Drag(Drawing(f), 3, mesh.X - 10, mesh.Y - 10, mesh.X + 10, mesh.Bottom + 10), Press("OK"), Type("0"), Type("0"))
        records = Section(Fem(f), 4)
        Check(records.Length = 12 AndAlso records.All(Function(r) r.EndsWith(",10,-5")), String.Join(" | ", records))
        Click(f, "荷重全解除ToolStripMenuItem")
        ' Clearing must bring the load count to 0 and remove every blue pixel.
        Check(Fem(f)(0)(4) = "0" AndAlso Not Has(Shot(Drawing(f)), AddressOf Blue), "loads left")
        ' Over 15000 nodes, twice the node count passes the size of the load node list.
        Click(Meshed(88), "荷重全解除ToolStripMenuItem")
    End Sub

    Public Sub ViewMenuTogglesDrawings()
        Dim f = Meshed()
        For Each name In {"節点番号要素番号ToolStripMenuItem", "境界条件ToolStripMenuItem"}
            For Each checked In {True, False}
                ' Each item is clicked twice: the first click checks it and must bring blue
                ' pixels, and the second unchecks it and must remove them.
                Click(f, name)
                Check(Item(f, name).Checked = checked AndAlso Has(Shot(Drawing(f)), AddressOf Blue) = checked, name & " " & checked)
            Next
        Next
    End Sub

    Public Sub FemWritesModelAndStartsIsop41()
        Dim written = Fem(Meshed())
        ' Header: 15 nodes, 1 material, 8 elements, and no constraints or loads.
        Check(String.Join(",", written(0)) = "15,1,8,0,0", String.Join(",", written(0)))
        Dim points = written.Skip(1).Take(15).Select(Function(r) Double.Parse(r(1)) & ":" & Double.Parse(r(2))).ToList()
        ' Node coordinates must all differ and must include the far corner 20,10 and region 1's
        ' middle 5,5.
        Check(points.Distinct().Count() = 15 AndAlso points.Contains("20:10") AndAlso points.Contains("5:5"), String.Join(" ", points))
        Check(String.Join(",", written(16)) = "1,210000,0.3,1", String.Join(",", written(16)))
        Dim elements = written.Skip(17).Take(8).ToList()
        Check(elements.All(Function(e) e.Length = 6 AndAlso e.Skip(1).Take(4).Distinct().Count() = 4 AndAlso e(5) = "1"), "elements")
        ' 1 header, 15 nodes, 1 material and 8 elements make 25 lines, and a closing title line
        ' makes 26.
        Check(written.Length = 26 AndAlso String.Join(",", written(25)) = "2D FEM analysis by isop41", written.Length.ToString())
    End Sub

    Public Sub FemRefusesOverTrialLimitOrWithoutIsop41()
        File.Delete(FemFile)
        ' Eight points an edge gives 64 + 64 − 8 = 120 nodes, over the 100 named in the message,
        ' so the file must not be written.
        Click(Meshed(8), "保存ToolStripMenuItem")
        Check(Seen.Count = 1 AndAlso Seen(0).StartsWith("節点数が100を超えています。"), String.Join(" | ", Seen))
        Check(Not File.Exists(FemFile), "written over the trial limit")
        Dim isop41 = Path.Combine(Application.StartupPath, "isop41.exe")
        ' The exe is moved aside and put back in Finally, so later tests find it even if the click
        ' throws.
        File.Move(isop41, isop41 & ".away")
        Try
            Click(Meshed(), "保存ToolStripMenuItem")
        Finally
            File.Move(isop41 & ".away", isop41)
        End Try
        Check(Seen.SequenceEqual({"isop41.exeが見つかりません。"}), String.Join(" | ", Seen))
    End Sub

    Public Sub VersionMessage()
        Click(Shown(), "VersionToolStripMenuItem")
        ' A single message must carry the expected version text.
        Check(Seen.Count = 1 AndAlso Seen(0).Contains("Ver.4 (2026.01)"), String.Join(" | ", Seen))
    End Sub

    Public Sub WrongLicenceKeyKeepsTrial()
        Dim f = Meshed(8)
        ' Entering wrong must bring a rejection after the prompt, while an empty key must end with
        ' the prompt alone.
        Click(f, "ライセンス認証ToolStripMenuItem", Type("wrong"))
        Check(Seen.SequenceEqual({"ライセンスキーを入力してください。", "パスワードが正しくありません。"}), String.Join(" | ", Seen))
        Click(f, "ライセンス認証ToolStripMenuItem", Type(""))
        Check(Seen.SequenceEqual({"ライセンスキーを入力してください。"}), String.Join(" | ", Seen))
        ' The 120-node mesh must still meet the trial limit afterwards.
        Click(f, "保存ToolStripMenuItem")
        Check(Seen.Count = 1 AndAlso Seen(0).StartsWith("節点数が100を超えています。"), String.Join(" | ", Seen))
    End Sub
End Module
