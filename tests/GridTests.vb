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

    ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "grid4v41-tests")
    ReadOnly FemFile As String = Path.Combine(Application.StartupPath, "isop4meshresult.tmp")

    Function Csv(name As String, text As String) As String
        Directory.CreateDirectory(Folder)
        Dim file = Path.Combine(Folder, name)
        IO.File.WriteAllText(file, text)
        Return file
    End Function

    Function Shown() As Form1
        Dim f As New Form1()
        f.Show()
        Pump(300)
        Return f
    End Function

    ''' <summary>A main window with the two-region model, n points an edge, opened through ファイル > 開く.</summary>
    Function Opened(Optional n As Integer = 3) As Form1
        Dim f = Shown()
        Click(f, "開くToolStripMenuItem", Choose(Csv("model.csv", String.Format(TwoRegions, n))))
        Return f
    End Function

    Function Meshed(Optional n As Integer = 3) As Form1
        Dim f = Opened(n)
        Click(f, "メッシュ分割ToolStripMenuItem")
        Return f
    End Function

    Function Status(f As Form) As String
        Return Find(Of StatusStrip)(f, "StatusStrip1").Items(0).Text.Trim()
    End Function

    Function Cells(grid As DataGridView) As String
        Return String.Join("; ", grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                           Select(Function(r) String.Join(",", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value))))
    End Function

    ''' <summary>The child process of the 終了 test: clicks 終了, which should end the process.</summary>
    Public Function QuitChild() As Integer
        Click(Shown(), "終了ToolStripMenuItem")
        Console.WriteLine("still running")
        Return 3
    End Function

    Public Sub StartShowsMenusAndTabs()
        Using p = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Application.StartupPath, "grid4v41.exe") & """") With {.UseShellExecute = False})
            Try
                Check(Pump(Function() Windows("^Grid4v41$"), 30000), "grid4v41.exe opened no main window")
            Finally
                p.Kill()
            End Try
        End Using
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
        Check(Cells(Find(Of DataGridView)(f, "dgvBasic")) = "2,13,1", Cells(Find(Of DataGridView)(f, "dgvBasic")))
        Dim nodes = Cells(Find(Of DataGridView)(f, "dgvNodes"))
        Check(nodes.StartsWith("1,0,0; 2,5,0;") AndAlso nodes.EndsWith("; 13,15,10"), nodes)
        Check(Cells(Find(Of DataGridView)(f, "dgvRegionConn")) = "1,0,2,0,0; 2,0,0,0,1", Cells(Find(Of DataGridView)(f, "dgvRegionConn")))
        Check(Cells(Find(Of DataGridView)(f, "dgvRegion")) = "1,1,3,3,1,2,3,4,5,6,7,8; 2,1,3,3,3,9,10,11,12,13,5,4", Cells(Find(Of DataGridView)(f, "dgvRegion")))
        Check(Cells(Find(Of DataGridView)(f, "dgvMaterial")) = "1,210000,0.3,1", Cells(Find(Of DataGridView)(f, "dgvMaterial")))
        Dim drawn = Ink(Shot(Find(Of PictureBox)(f, "PictureBox1")))
        Check(drawn.Width > 100 AndAlso drawn.Height > 50, "regions not drawn: " & drawn.ToString())
    End Sub
    Function Drawing(f As Form) As PictureBox
        Return Find(Of PictureBox)(f, "PictureBox1")
    End Function

    ''' <summary>Right-drags a box round the whole drawing, answering the dialogs that follow.</summary>
    Sub SelectAll(f As Form, ParamArray replies As Action(Of Form)())
        Dim pb = Drawing(f)
        Answering(Sub() Drag(pb, 3, 10, 10, pb.Width - 10, pb.Height - 10), replies)
    End Sub

    Function Isop41Processes() As List(Of Integer)
        Dim found As New List(Of Integer)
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
        File.Delete(FemFile)
        Dim before = Isop41Processes()
        Click(f, "保存ToolStripMenuItem")
        Dim started As New List(Of Integer)
        Check(Pump(Function()
                       started = Isop41Processes().Except(before).ToList()
                       Return started.Any()
                   End Function, 10000), "isop41.exe was not started")
        For Each id In started
            Process.GetProcessById(id).Kill()
        Next
        Return File.ReadAllLines(FemFile).Select(Function(l) l.Split(","c).Select(Function(x) x.Trim()).Where(Function(x) x <> "").ToArray()).ToArray()
    End Function

    ''' <summary>The constraint records of a written FEM file, as "node,x flag,x value,y flag,y value".</summary>
    Function Constraints(fem As String()()) As String()
        Dim h = fem(0).Select(Function(x) CInt(x)).ToArray()
        Return fem.Skip(1 + h(0) + h(1) + h(2)).Take(h(3)).Select(Function(r) String.Join(",", r)).ToArray()
    End Function

    ''' <summary>The load records of a written FEM file, as "node,fx,fy".</summary>
    Function Loads(fem As String()()) As String()
        Dim h = fem(0).Select(Function(x) CInt(x)).ToArray()
        Return fem.Skip(1 + h(0) + h(1) + h(2) + h(3)).Take(h(4)).Select(Function(r) String.Join(",", r)).ToArray()
    End Function

    Public Sub ConstraintValuesReachFemFile()
        Dim f = Meshed()
        Click(f, "Xy方向変位同時拘束ToolStripMenuItem")
        SelectAll(f, Press("OK"), Type("0.25"), Type("0"))
        Check(Seen(0).StartsWith("選択された節点番号：") AndAlso Seen(0).Contains("15"), Seen(0))
        Dim records = Constraints(Fem(f))
        Check(records.Length = 15 AndAlso records.All(Function(r) r.EndsWith(",1,0.25,1,0")), String.Join(" | ", records))
    End Sub

    Public Sub DrawingPansAndZooms()
        Dim f = Meshed()
        Dim pb = Drawing(f)
        Dim before = Ink(Shot(pb))
        Dim x = before.X + before.Width \ 2, y = before.Y + before.Height \ 2
        Drag(pb, 1, x, y, x - 30, y + 20)
        Dim panned = Ink(Shot(pb))
        Check(panned.Size = before.Size AndAlso panned.X - before.X = -30 AndAlso panned.Y - before.Y = 20, before.ToString() & " -> " & panned.ToString())
        ' One wheel step enlarges by 1.1 about the pointer, here the middle of the mesh.
        x -= 30 : y += 20
        Xdo("mousemove", At(pb, x, y), "click", "1", "click", "4")
        Dim zoomed = Ink(Shot(pb))
        Check(Math.Abs(zoomed.Width / panned.Width - 1.1) < 0.02 AndAlso Math.Abs(zoomed.Height / panned.Height - 1.1) < 0.02 AndAlso
              Math.Abs(zoomed.X + zoomed.Width / 2 - x) < 3 AndAlso Math.Abs(zoomed.Y + zoomed.Height / 2 - y) < 3,
              panned.ToString() & " -> " & zoomed.ToString())
    End Sub
End Module
