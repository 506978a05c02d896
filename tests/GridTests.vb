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
End Module
