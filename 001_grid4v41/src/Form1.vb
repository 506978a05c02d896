' Turns coarse eight-node regions into a mesh of four-node quadrilateral elements and lets the
' user attach displacement constraints and nodal loads before writing a solver input file. Data
' comes from a CSV file or the five grids. LoadFromGrid copies the grids into the shared arrays,
' Meshgenerate interpolates and stitches the regions into nodes and elements, and
' Collins_BandwidthReduction_Quad renumbers the nodes. ScaleSet must run after coordinates change,
' because every drawing routine and the box selection read the screen arrays it fills. Constraints
' and loads are stored per degree of freedom, with x of node n at 2n-1 and y at 2n.
Imports System.IO
Imports System.Text
Imports System.Drawing.Drawing2D

Public Class Form1
    ''' <summary>
    ''' DrawMode picks the layers PictureBox1_Paint draws. CurrentMode picks what a right-button box
    ''' selection assigns to the chosen nodes: disx, disy, disxy, forcex, forcey or forcexy, or
    ''' nothing when empty.
    ''' </summary>
    Dim DrawMode As String = "", CurrentMode As String = ""
    'Grid用
    Private Const mxnd As Integer = 30000 + 1         ' = 30001
    ''' <summary>
    ''' Element capacity, with the same 1-based convention.
    ''' </summary>
    Private Const mxelm As Integer = 40000 + 1        ' = 40001
    Private Const mxnd4 As Integer = mxnd * 4         ' = 120004
    Private Const mxnd8 As Integer = mxnd * 8         ' = 240008
    ''' <summary>
    ''' Model coordinates of the generated mesh nodes, filled by Meshgenerate and permuted by the
    ''' renumbering.
    ''' </summary>
    Dim xx(mxnd) As Single
    Dim yy(mxnd) As Single
    ''' <summary>
    ''' Screen coordinates of the mesh nodes, xxg = sx*xx + xoff and yyg = sy*yy + yoff, using the
    ''' scale from ScaleSet; the drawing routines and the node selection read these rather than xx
    ''' and yy.
    ''' </summary>
    Dim xxg(mxnd) As Single
    Dim yyg(mxnd) As Single
    ''' <summary>
    ''' Coarse node coordinates as read from the file or grid (XP, YP) and their screen positions
    ''' (XPG, YPG), numbered from 1 and at most 600.
    ''' </summary>
    Dim XP(600) As Single, YP(600) As Single
    Dim XPG(600) As Single, YPG(600) As Single, MTJ(mxnd, 3) As Integer
    ''' <summary>
    ''' Corner node numbers of each four-node element in the order ii, jj, kk, ll, plus Young's
    ''' modulus (ee) and Poisson ratio (pp) indexed by material number.
    ''' </summary>
    Dim ii(mxnd) As Integer, jj(mxnd) As Integer, kk(mxnd) As Integer, ll(mxnd) As Integer, ee(mxelm) As Single, pp(mxelm) As Single
    ''' <summary>
    ''' Thickness per material number.
    ''' </summary>
    Dim hh(mxelm) As Single
    ''' <summary>
    ''' Material number of each element, copied from the region it was generated in.
    ''' </summary>
    Dim mm(mxelm) As Integer
    ''' <summary>
    ''' INBP is the number of coarse nodes and INRG1 the number of regions. NDN1(region, 1..8) holds
    ''' the eight coarse node numbers of a region, alternating corner and midside around the
    ''' boundary in the order the shape functions in Meshgenerate expect.
    ''' </summary>
    Dim name0 As String, INBP As Integer, INRG1 As Integer, NDN1(600, 9) As Integer
    ''' <summary>
    ''' jt1(region, edge) is the region across edge 1..4 (bottom, right, top, left in the grid
    ''' headers); zero or negative means a free edge. ifix is the fixed flag per degree of freedom,
    ''' x at 2n-1 and y at 2n, so 60002 slots cover mxnd nodes.
    ''' </summary>
    Dim jt1(600, 5) As Integer, ifix(60002) As Integer
    Dim uu(mxnd) As Single
    Dim vv(mxnd) As Single
    ''' <summary>
    ''' np and ne count the generated mesh nodes and elements; nm counts materials.
    ''' </summary>
    Dim np As Integer, ne As Integer, nm As Integer
    Dim np2 As Integer
    Public new_num(np) As Integer
    ''' <summary>
    ''' Number of node rows and columns each region is divided into, by region number; a region
    ''' yields (nrow-1)*(ncol-1) elements.
    ''' </summary>
    Dim nrow(600) As Integer
    Dim ncol(600) As Integer
    Dim matnoArr(600) As Integer   ' 領域ごと材料番号
    ''' <summary>
    ''' tu holds prescribed displacements and tf nodal forces, indexed per degree of freedom like
    ''' ifix. nfix counts nodes with any fixed direction and nf counts nodes with a non-zero force
    ''' component.
    ''' </summary>
    Dim tu(60002) As Single, tf(60002) As Single, nfix As Integer = 0, nf As Integer = 0
    ''' <summary>
    ''' ibound(1..nbound) and iload(1..nload) list constrained and loaded node numbers, each node
    ''' once. BoundaryConditionDraw and the file written by 保存 walk these lists instead of scanning
    ''' all nodes.
    ''' </summary>
    Dim ibound(mxnd) As Integer, iload(mxnd) As Integer, nbound As Integer = 0, nload As Integer = 0

    'Picturebox表示用
    Dim offset As New PointF(0, 0)
    ''' <summary>
    ''' zoomFactor and the pan offset declared above sit on top of the ScaleSet mapping: a drawn
    ''' point p appears on screen at p*zoomFactor + offset.
    ''' </summary>
    Dim zoomFactor As Single = 1.0
    Dim isDragging As Boolean = False
    Dim dragStart As Point

    ' 選択モードの状態管理
    Dim isSelecting As Boolean = False
    ''' <summary>
    ''' Corners of the right-button drag in raw mouse coordinates, untouched by zoom or pan.
    ''' </summary>
    Dim selectStart As Point
    Dim selectEnd As Point
    ''' <summary>
    ''' selectedNodes holds only the latest box selection; markedNodes accumulates every node ever
    ''' selected, without duplicates.
    ''' </summary>
    Dim selectedNodes As New List(Of Integer)
    Dim markedNodes As New List(Of Integer)

    ''' <summary>
    ''' Model-to-screen mapping computed by ScaleSet: screen = model*scale + offset. sy is negative,
    ''' so model y grows upward on screen.
    ''' </summary>
    Dim sx, sy, xoff, yoff As Single
    Dim isDataLoaded As Boolean = False
    ''' <summary>
    ''' Set once a file has been opened; the mesh menu handlers then skip the coarse-region
    ''' confirmation dialog.
    ''' </summary>
    Dim Fileflag = False
    ''' <summary>
    ''' Set while PropagateDivisionConsistency writes grid cells, so the CellValueChanged events
    ''' raised by those writes do not start another propagation.
    ''' </summary>
    Private isUpdating As Boolean = False  ' 再入防止

    ''' <summary>
    ''' Sets up the drawing surface and the five grids with the column names that LoadFromGrid,
    ''' FindRegionRow and the other grid readers look up by name. The constraint, load and display
    ''' menus stay disabled until a file is opened or a mesh is generated.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PictureBox1.BackColor = Color.White
        Me.DoubleBuffered = True  ' 再描画のチラつきを防ぐ
        ' The wheel handler is attached here rather than through a Handles clause, so
        ' PictureBox1_MouseWheel carries none.
        AddHandler PictureBox1.MouseWheel, AddressOf PictureBox1_MouseWheel
        PictureBox1.SizeMode = PictureBoxSizeMode.Zoom  ' 図形をスケーリング
        メッシュToolStripMenuItem.Enabled = True
        変位拘束ToolStripMenuItem.Enabled = False
        荷重ToolStripMenuItem.Enabled = False
        表示ToolStripMenuItem.Enabled = False

        TabControl1.Width = 403
        TabControl1.Height = 317  ' ← タブが3つ表示されるくらい

        With dgvBasic
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .Columns.Clear()
            .Columns.Add("ColRegion", "領域数")
            .Columns.Add("ColNodes", "節点数")
            .Columns.Add("ColMaterial", "材料数")
            .Rows.Clear()
            .Columns("ColRegion").Width = 70
            .Columns("ColNodes").Width = 70
            .Columns("ColMaterial").Width = 50
        End With

        With dgvNodes
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .Columns.Clear()
            .Columns.Add("NodeNo", "節点番号")
            .Columns.Add("X", "X座標")
            .Columns.Add("Y", "Y座標")
            .Rows.Clear()
            .Columns("NodeNo").Width = 60
            .Columns("X").Width = 55
            .Columns("Y").Width = 55
        End With

        With dgvRegionConn
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .Columns.Clear()
            .Columns.Add("RegionNo", "領域番号")
            .Columns.Add("Bottom", "辺1")
            .Columns.Add("Right", "辺2")
            .Columns.Add("Top", "辺3")
            .Columns.Add("Left", "辺4")
            .Rows.Clear()
            .Columns("RegionNo").Width = 70
            .Columns("Bottom").Width = 50
            .Columns("Right").Width = 50
            .Columns("Top").Width = 50
            .Columns("Left").Width = 50
        End With

        With dgvRegion
            .Columns.Clear()
            .Columns.Add("RegionNo", "領域番号")
            .Columns.Add("MaterialNo", "材料番号")
            .Columns.Add("NRows", "行数")
            .Columns.Add("NCols", "列数")

            ' Columns Ndn1..Ndn8 take the eight coarse nodes of each region and sit at cell
            ' positions 4..11, which UpdateVariablesFromGrid relies on.
            For i = 1 To 8
                .Columns.Add("Ndn" & i, "Ndn" & i)
            Next

            .Rows.Clear()
            .Columns("RegionNo").Width = 60
            .Columns("MaterialNo").Width = 60
            .Columns("NRows").Width = 50
            .Columns("NCols").Width = 50
            .Columns("Ndn1").Width = 50
            .Columns("Ndn2").Width = 50
            .Columns("Ndn3").Width = 50
            .Columns("Ndn4").Width = 50
            .Columns("Ndn5").Width = 50
            .Columns("Ndn6").Width = 50
            .Columns("Ndn7").Width = 50
            .Columns("Ndn8").Width = 50
        End With

        With dgvMaterial
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .Columns.Clear()
            .Columns.Add("MaterialNo", "材料番号")
            .Columns.Add("縦弾性係数", "縦弾性係数")
            .Columns.Add("ポアソン比", "ポアソン比")
            .Columns.Add("厚さ", "厚さ")
            .Rows.Clear()
        End With

    End Sub
    ''' <summary>
    ''' Keeps the grid panel at a fixed 400-pixel width on the left and gives the PictureBox the
    ''' rest, below a band four menu-heights tall. ScaleSet is not rerun here, so an existing
    ''' drawing keeps its scale.
    ''' </summary>
    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        Dim menuHeight As Integer = 4 * MenuStrip1.Height
        Dim gap As Integer = 10  ' マージン

        TabControl1.Left = 0
        TabControl1.Top = menuHeight
        TabControl1.Width = 400
        TabControl1.Height = Me.ClientSize.Height - menuHeight

        PictureBox1.Left = TabControl1.Right
        PictureBox1.Top = menuHeight
        PictureBox1.Width = Me.ClientSize.Width - PictureBox1.Left - gap
        PictureBox1.Height = Me.ClientSize.Height - menuHeight

        PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
    End Sub
    ''' <summary>
    ''' Applies pan and then zoom, so a point p drawn by any routine lands at p*zoomFactor + offset
    ''' on screen, the same mapping PictureBox1_MouseUp uses to hit-test nodes.
    ''' </summary>
    Private Sub PictureBox1_Paint(sender As Object, e As PaintEventArgs) Handles PictureBox1.Paint
        Dim g As Graphics = e.Graphics
        g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
        g.TranslateTransform(offset.X, offset.Y)
        g.ScaleTransform(zoomFactor, zoomFactor)

        ' Each mode stacks layers: the mesh first, then node and element numbers, then constraint
        ' and load symbols. An empty DrawMode draws nothing.
        Select Case DrawMode
            Case "CoarseMesh" : Coarsemesh(g)
            Case "MeshDraw" : MeshDraw(g)
            Case "MeshandNodeDraw"
                MeshDraw(g) : NodeNumberDraw(g) : ElementNumberDraw(g)
            Case "NodeandElementDraw" : MeshDraw(g) : NodeNumberDraw(g) : ElementNumberDraw(g)
            Case "BoundaryConditionDraw" : MeshDraw(g) : NodeNumberDraw(g) : ElementNumberDraw(g) : BoundaryConditionDraw(g)
        End Select

        ' The selection rectangle is in mouse coordinates, so the transform is dropped before it
        ' is drawn.
        If isSelecting Then
            g.ResetTransform()
            Dim x As Integer = Math.Min(selectStart.X, selectEnd.X)
            Dim y As Integer = Math.Min(selectStart.Y, selectEnd.Y)
            Dim w As Integer = Math.Abs(selectStart.X - selectEnd.X)
            Dim h As Integer = Math.Abs(selectStart.Y - selectEnd.Y)
            g.DrawRectangle(Pens.Red, x, y, w, h)
        End If
    End Sub

    ''' <summary>
    ''' Zooms by 10% per wheel event and shifts offset so the model point under the cursor stays
    ''' put. Example: offset 0, zoom 1, mouse at x = 100 gives relX = 100; after zooming to 1.1,
    ''' offset.X = 100 - 110 = -10, and that point is again drawn at 100*1.1 - 10 = 100.
    ''' </summary>
    Private Sub PictureBox1_MouseWheel(sender As Object, e As MouseEventArgs)
        Dim oldZoom As Single = zoomFactor
        ' Only the sign of Delta is used, so each wheel event changes the zoom by exactly one
        ' step.
        If e.Delta > 0 Then
            zoomFactor *= 1.1F
        Else
            zoomFactor /= 1.1F
        End If

        ' ズーム中心をマウス位置に
        Dim mouseX As Integer = e.X
        Dim mouseY As Integer = e.Y
        Dim relX As Single = (mouseX - offset.X) / oldZoom
        Dim relY As Single = (mouseY - offset.Y) / oldZoom
        offset.X = mouseX - relX * zoomFactor
        offset.Y = mouseY - relY * zoomFactor

        PictureBox1.Invalidate()
    End Sub

    ''' <summary>
    ''' The left button starts panning and the right button starts a box selection. Focusing the
    ''' PictureBox lets it receive the wheel events used for zooming.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseDown
        If e.Button = MouseButtons.Left Then
            PictureBox1.Focus()
            isDragging = True
            dragStart = e.Location
        ElseIf e.Button = MouseButtons.Right Then
            isSelecting = True
            selectStart = e.Location
            selectEnd = e.Location
        End If
    End Sub

    ''' <summary>
    ''' Each mouse step is added to offset and dragStart is moved to the new point, so the steps
    ''' accumulate into the total pan.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseMove
        If isDragging Then
            offset.X += e.X - dragStart.X
            offset.Y += e.Y - dragStart.Y
            dragStart = e.Location
            PictureBox1.Invalidate()
        ElseIf isSelecting Then
            selectEnd = e.Location
            PictureBox1.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Ends a pan or a box selection. For a selection it collects the nodes whose screen position
    ''' lies inside the box and applies the value typed for CurrentMode. It then recounts nfix and
    ''' nf over all nodes and merges the selection into ibound and iload.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseUp
        If isDragging Then
            isDragging = False
            Exit Sub
        End If

        If Not isSelecting Then Exit Sub
        isSelecting = False
        selectedNodes.Clear()

        ' 選択範囲（スクリーン座標）
        Dim left = Math.Min(selectStart.X, selectEnd.X)
        Dim right = Math.Max(selectStart.X, selectEnd.X)
        Dim top = Math.Min(selectStart.Y, selectEnd.Y)
        Dim bottom = Math.Max(selectStart.Y, selectEnd.Y)

        ' Same mapping as the Paint transform, screen = xxg*zoomFactor + offset. A node exactly on
        ' the box edge counts as inside.
        For i As Integer = 1 To np
            Dim screenX As Single = xxg(i) * zoomFactor + offset.X
            Dim screenY As Single = yyg(i) * zoomFactor + offset.Y

            ' スクリーン座標が選択範囲内にあれば選択
            If screenX >= left AndAlso screenX <= right AndAlso screenY >= top AndAlso screenY <= bottom Then
                selectedNodes.Add(i)
            End If
        Next

        If selectedNodes.Count > 0 Then
            MessageBox.Show("選択された節点番号：" & vbCrLf & String.Join(", ", selectedNodes), "選択結果", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' With CurrentMode empty, no value is asked for, but the selected nodes are still added to
        ' markedNodes.
        If selectedNodes.Count > 0 Then
            If CurrentMode = "disx" Then
                Dim val = InputBox("x方向変位を入力してください", "x変位拘束", "0")
                Dim fx As Single
                ' A non-numeric entry leaves earlier values untouched. A zero entry still fixes
                ' the direction, with zero prescribed displacement.
                If Single.TryParse(val, fx) Then
                    For Each nodeNo In selectedNodes
                        ' Degree-of-freedom numbering: x of node n is 2n-1 and y is 2n. Example:
                        ' node 7 maps to slots 13 and 14.
                        ifix(2 * nodeNo - 1) = 1
                        tu(2 * nodeNo - 1) = fx
                    Next
                Else
                    MessageBox.Show("数値が不正です")
                End If

            ElseIf CurrentMode = "disy" Then
                Dim val = InputBox("y方向変位を入力してください", "y変位拘束", "0")
                Dim fy As Single
                If Single.TryParse(val, fy) Then
                    For Each nodeNo In selectedNodes
                        ifix(2 * nodeNo) = 1
                        tu(2 * nodeNo) = fy
                    Next
                Else
                    MessageBox.Show("数値が不正です")
                End If
            ElseIf CurrentMode = "disxy" Then
                Dim valX = InputBox("x方向変位を入力してください", "x変位拘束", "0")
                Dim valY = InputBox("y方向変位を入力してください", "y変位拘束", "0")
                Dim fx As Single, fy As Single

                ' Both entries must parse; if either fails, neither direction is changed.
                If Single.TryParse(valX, fx) AndAlso Single.TryParse(valY, fy) Then
                    For Each nodeNo In selectedNodes
                        ifix(2 * nodeNo - 1) = 1
                        tu(2 * nodeNo - 1) = fx
                        ifix(2 * nodeNo) = 1
                        tu(2 * nodeNo) = fy
                    Next
                Else
                    MessageBox.Show("いずれかの数値が不正です")
                End If

            ElseIf CurrentMode = "forcex" Then
                Dim val = InputBox("x方向荷重を入力してください", "x方向荷重", "0")
                Dim fx As Single
                ' Loads only set tf. Entering 0 takes the node out of the loaded set in the
                ' recount below, because a node counts as loaded only with a non-zero component.
                If Single.TryParse(val, fx) Then
                    For Each nodeNo In selectedNodes
                        tf(2 * nodeNo - 1) = fx
                    Next
                Else
                    MessageBox.Show("数値が不正です")
                End If
            ElseIf CurrentMode = "forcey" Then
                Dim val = InputBox("y方向荷重を入力してください", "y方向荷重", "0")
                Dim fy As Single
                If Single.TryParse(val, fy) Then
                    For Each nodeNo In selectedNodes
                        tf(2 * nodeNo) = fy
                    Next
                Else
                    MessageBox.Show("数値が不正です")
                End If
            ElseIf CurrentMode = "forcexy" Then
                Dim valX = InputBox("x方向荷重を入力してください", "x方向荷重", "0")
                Dim valY = InputBox("y方向荷重を入力してください", "y方向荷重", "0")
                Dim fx As Single, fy As Single

                If Single.TryParse(valX, fx) AndAlso Single.TryParse(valY, fy) Then
                    For Each nodeNo In selectedNodes
                        tf(2 * nodeNo - 1) = fx
                        tf(2 * nodeNo) = fy
                    Next
                Else
                    MessageBox.Show("いずれかの数値が不正です")
                End If
            End If
            ' Nodes are marked whatever the mode and whether or not the entry parsed.
            For Each nodeNo In selectedNodes
                If Not markedNodes.Contains(nodeNo) Then
                    markedNodes.Add(nodeNo)
                End If
            Next
        End If

        ' 拘束節点数と拘束節点番号の集約
        nfix = 0
        Dim countedNodes(np) As Boolean
        For i = 1 To np
            If ifix(2 * i - 1) = 1 OrElse ifix(2 * i) = 1 Then
                If Not countedNodes(i) Then
                    nfix += 1
                    countedNodes(i) = True
                End If
            End If
        Next

        ' 荷重節点数の再集約
        nf = 0
        ' A node counts as loaded when either force component is non-zero.
        Dim countedLoadNodes(np) As Boolean
        For i = 1 To np
            If tf(2 * i - 1) <> 0 OrElse tf(2 * i) <> 0 Then
                If Not countedLoadNodes(i) Then
                    nf += 1
                    countedLoadNodes(i) = True
                End If
            End If
        Next

        ' 変位拘束節点
        ' 境界節点のリストを再集約
        ' 1. ifix から nbound と ibound を再構成（重複防止）
        For Each nodeNo In selectedNodes
            If ifix(2 * nodeNo - 1) = 1 OrElse ifix(2 * nodeNo) = 1 Then
                Dim exists As Boolean = False
                For i = 1 To nbound
                    If ibound(i) = nodeNo Then
                        exists = True
                        Exit For
                    End If
                Next
                If Not exists Then
                    nbound += 1
                    ibound(nbound) = nodeNo
                End If
            End If
        Next

        ' 荷重節点
        ' 境界節点のリストを再集約
        ' 1. tf から nload と iload を再構成（重複防止）
        ' Nodes whose load was entered as 0 leave iload first, so that iload(1 to nf) are the loaded
        ' nodes.
        Dim kept As Integer = 0
        For i = 1 To nload
            If tf(2 * iload(i) - 1) <> 0 OrElse tf(2 * iload(i)) <> 0 Then
                kept += 1
                iload(kept) = iload(i)
            End If
        Next
        nload = kept
        ' Newly selected nodes with a non-zero force are appended after the kept entries, skipping
        ' any node already listed.
        For Each nodeNo In selectedNodes
            If tf(2 * nodeNo - 1) <> 0 OrElse tf(2 * nodeNo) <> 0 Then
                Dim exists As Boolean = False
                For i = 1 To nload
                    If iload(i) = nodeNo Then
                        exists = True
                        Exit For
                    End If
                Next
                If Not exists Then
                    nload += 1
                    iload(nload) = nodeNo
                End If
            End If
        Next
        PictureBox1.Invalidate()
    End Sub
    ' Data関連
    Private Sub X方向変位拘束ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X方向変位拘束ToolStripMenuItem.Click
        ' Each constraint or load menu item only sets CurrentMode. The actual assignment happens
        ' in PictureBox1_MouseUp on the next right-button box selection.
        CurrentMode = "disx"
        MessageBox.Show("右ボタンで範囲を指示して，拘束節点を選択してください")
    End Sub
    Private Sub Y方向変位拘束ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Y方向変位拘束ToolStripMenuItem.Click
        CurrentMode = "disy"
        MessageBox.Show("右ボタンで範囲を指示して，拘束節点を選択してください")
    End Sub
    Private Sub Xy方向変位同時拘束ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Xy方向変位同時拘束ToolStripMenuItem.Click
        CurrentMode = "disxy"
        MessageBox.Show("右ボタンで範囲を指示して，拘束節点を選択してください")
    End Sub
    Private Sub X方向荷重ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X方向荷重ToolStripMenuItem.Click
        CurrentMode = "forcex"
        MessageBox.Show("右ボタンで範囲を指示して，荷重節点を選択してください")
    End Sub

    Private Sub Y方向荷重ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Y方向荷重ToolStripMenuItem.Click
        CurrentMode = "forcey"
        MessageBox.Show("右ボタンで範囲を指示して，荷重節点を選択してください")
    End Sub
    Private Sub Xy方向荷重ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Xy方向荷重ToolStripMenuItem.Click
        CurrentMode = "forcexy"
        MessageBox.Show("右ボタンで範囲を指示して，荷重節点を選択してください")
    End Sub
    Private Sub 図形AToolStripMenuItem_Click(sender As Object, e As EventArgs)
        selectedNodes.Clear()

    End Sub
    Private Sub 終了ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 終了ToolStripMenuItem.Click
        'VB終了
        End
    End Sub
    ''' <summary>
    ''' Ctrl+X in a cell being edited cuts its text; elsewhere it is 終了's shortcut.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = 終了ToolStripMenuItem.ShortcutKeys AndAlso TypeOf ActiveControl Is DataGridViewTextBoxEditingControl Then Return False
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Resets all state, reads the CSV into the arrays and grids, scales the coarse regions to the
    ''' picture and shows them. The mesh is not generated until a mesh menu item is chosen.
    ''' </summary>
    Private Sub 開くToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 開くToolStripMenuItem.Click
        Fileflag = True
        ClearAllVariables()
        Dataread()
        ScaleSet()
        DrawMode = "CoarseMesh"
        PictureBox1.Invalidate()   ' 描画更新

        メッシュToolStripMenuItem.Enabled = True
        変位拘束ToolStripMenuItem.Enabled = True
        荷重ToolStripMenuItem.Enabled = True
        表示ToolStripMenuItem.Enabled = True
    End Sub

    ''' <summary>
    ''' Reads the coarse model CSV in a fixed order. First a title token and the region, node and
    ''' material counts. Then one record per coarse node (number, x, y), one per region for its four
    ''' edge neighbours, and one per region for material, rows, columns and eight node numbers.
    ''' Last, one record per material (number, E, Poisson ratio, thickness). Each table is rebuilt
    ''' in its grid as it is read, and a mismatched node or material number stops the read with the
    ''' grids only partly filled.
    ''' </summary>
    Public Sub Dataread()
        Dim i As Integer
        ' Holds the eight coarse node tokens of one region; only slots 1..8 are used.
        Dim mel(9) As Object

        isDataLoaded = True '粗要素データを読み込む

        For i = 1 To mxnd
            tf(i) = 0.0
            tu(i) = 0.0
            uu(i) = 0.0
            vv(i) = 0.0
            ibound(i) = 0
            iload(i) = 0
        Next
        For i = 1 To 60000 + 2
            ifix(i) = 0
        Next
        Dim nd As Integer
        Dim matNo As Integer
        Dim fd As New OpenFileDialog()

        fd.Filter = "データファイル (*.csv)|*.csv"  'csvファイル用のフィルターに
        Dim node As Integer '  粗節点番号
        Dim element As Integer ' 粗要素番号

        If fd.ShowDialog() = DialogResult.OK Then
            Dim filePath As String = fd.FileName
            ' ファイルの読み込み
            FileOpen(1, filePath, OpenMode.Input)
            Try

                Dim text As String = ""
                ' The first token is a title and is discarded.
                Input(1, text)

                '領域数
                Dim region_no As Integer
                Input(1, region_no) '領域数
                Input(1, INBP) '節点数
                Input(1, nm) '材料数

                With dgvBasic
                    .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                    .CurrentCell = Nothing
                    dgvBasic.Columns.Clear()
                    dgvBasic.Columns.Add("ColRegion", "領域数")
                    dgvBasic.Columns.Add("ColNodes", "節点数")
                    dgvBasic.Columns.Add("ColMaterial", "材料数")
                    dgvBasic.Rows.Clear()
                    .Columns("ColRegion").Width = 70
                    .Columns("ColNodes").Width = 70
                    .Columns("ColMaterial").Width = 50
                End With

                dgvBasic.Rows.Add(region_no, INBP, nm)

                With dgvNodes
                    .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                    .CurrentCell = Nothing
                    .Columns.Clear()
                    .Columns.Add("NodeNo", "節点番号")
                    .Columns.Add("X", "X座標")
                    .Columns.Add("Y", "Y座標")
                    .Rows.Clear()
                    .Columns("NodeNo").Width = 60
                    .Columns("X").Width = 55
                    .Columns("Y").Width = 55
                End With
                INRG1 = region_no
                For i = 1 To INBP
                    Input(1, node) '  粗節点番号
                    Input(1, XP(i)) : Input(1, YP(i)) '  粗節点座標
                    dgvNodes.Rows.Add(i, XP(i), YP(i))
                    ' The row is added to the grid before the number is checked, so a mismatched
                    ' record still appears in dgvNodes.
                    If i <> node Then
                        MsgBox("データエラー  （粗節点番号） ")
                        FileClose(1)
                        Exit Sub
                    End If
                Next i

                With dgvRegionConn
                    .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                    .CurrentCell = Nothing
                    .Columns.Clear()
                    .Columns.Add("RegionNo", "領域番号")
                    .Columns.Add("Bottom", "辺1")
                    .Columns.Add("Right", "辺2")
                    .Columns.Add("Top", "辺3")
                    .Columns.Add("Left", "辺4")
                    .Rows.Clear()
                    .Columns("RegionNo").Width = 70
                    .Columns("Bottom").Width = 50
                    .Columns("Right").Width = 50
                    .Columns("Top").Width = 50
                    .Columns("Left").Width = 50
                End With

                For i = 1 To region_no
                    ' Neighbour data is stored under the region number read from the file, while
                    ' the grid below lists regions 1..INRG1 in order, so the two agree only when
                    ' the file numbers its regions 1..n.
                    Input(1, element) : Input(1, jt1(element, 1)) : Input(1, jt1(element, 2))
                    Input(1, jt1(element, 3)) : Input(1, jt1(element, 4))
                Next i
                For i = 1 To INRG1
                    dgvRegionConn.Rows.Add(i, jt1(i, 1), jt1(i, 2), jt1(i, 3), jt1(i, 4))
                Next
                ne = 0
                np = 0

                '' 領域分割データ dgvRegion
                With dgvRegion
                    .CurrentCell = Nothing
                    .Columns.Clear()
                    .Columns.Add("RegionNo", "領域番号")
                    .Columns.Add("MaterialNo", "材料番号")
                    .Columns.Add("NRows", "行数")
                    .Columns.Add("NCols", "列数")
                    For j = 1 To 8
                        .Columns.Add("Ndn" & j, "Ndn" & j)
                    Next
                    .Rows.Clear()
                    .Columns("RegionNo").Width = 60
                    .Columns("MaterialNo").Width = 60
                    .Columns("NRows").Width = 50
                    .Columns("NCols").Width = 50
                    .Columns("Ndn1").Width = 50
                    .Columns("Ndn2").Width = 50
                    .Columns("Ndn3").Width = 50
                    .Columns("Ndn4").Width = 50
                    .Columns("Ndn5").Width = 50
                    .Columns("Ndn6").Width = 50
                    .Columns("Ndn7").Width = 50
                    .Columns("Ndn8").Width = 50
                End With
                ' Material, division counts and node list are stored by the loop counter i, while
                ' the grid row shows the region number read from the file.
                For i = 1 To region_no
                    Input(1, element) ''粗要素番号
                    Input(1, matNo) ''材料番号
                    Input(1, nrow(i)) '行列数
                    Input(1, ncol(i))
                    Input(1, mel(1)) : Input(1, mel(2)) : Input(1, mel(3)) : Input(1, mel(4))
                    Input(1, mel(5)) : Input(1, mel(6)) : Input(1, mel(7)) : Input(1, mel(8))
                    matnoArr(i) = matNo
                    dgvRegion.Rows.Add(element, matNo, nrow(i), ncol(i), mel(1), mel(2), mel(3), mel(4), mel(5), mel(6), mel(7), mel(8))
                    For j = 1 To 8
                        NDN1(i, j) = CInt(mel(j))
                    Next
                Next i
                If nm > 31 Then
                    MsgBox("材料数エラー （材料数 =< 30 ） ")
                    FileClose(1)
                    Exit Sub
                End If

                ''材料データ dgvMaterial
                With dgvMaterial
                    .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                    .CurrentCell = Nothing
                    .Columns.Clear()
                    .Columns.Add("MaterialNo", "材料番号")
                    .Columns.Add("縦弾性係数", "縦弾性係数")
                    .Columns.Add("ポアソン比", "ポアソン比")
                    .Columns.Add("厚さ", "厚さ")
                    .Rows.Clear()
                End With

                ' Material properties are indexed by the loop counter; the number in the file must
                ' equal it, or the read stops.
                For i = 1 To nm
                    Input(1, nd)
                    Input(1, ee(i)) : Input(1, pp(i)) : Input(1, hh(i))

                    dgvMaterial.Rows.Add(i, ee(i), pp(i), hh(i))
                    If i <> nd Then
                        MsgBox("データエラー  （材料データ） ")
                        FileClose(1)
                        Exit Sub
                    End If

                Next i
            Finally
                FileClose(1)
            End Try
        End If
    End Sub

    ' 節点と要素を再生成する処理
    Private Sub Meshgenerate()
        ' Generates nodes region by region. A region's eight coarse nodes define a serendipity
        ' mapping from natural coordinates (ksi, ita) to x-y, and an nrow by ncol grid of points
        ' is mapped through it. Points on an edge shared with an earlier region reuse that
        ' region's node numbers, and the rest get new ones. Each grid cell becomes a four-node
        ' element with the region's material. Screen coordinates are refreshed and the nodes
        ' renumbered at the end.
        Dim inrg As Integer
        Dim felx(9) As Object, fely(9) As Object, fn(9) As Object
        ' fgx(i, j) holds the global node number of grid point (row i, column j), where 0 means
        ' not yet assigned; fxg and fyg hold its interpolated coordinates. Rows and columns are
        ' limited to 601.
        Dim fgx(601, 601) As Object, fxg(601, 601) As Object, fyg(601, 601) As Object
        ' fms(region, edge, position) keeps the global numbers along each edge of every generated
        ' region so that later neighbours can reuse them. l1(this edge, neighbour edge) is +1 when
        ' the two edges run in the same order and -1 when reversed.
        Dim fms(3000, 5, 601) As Object, l1(4, 4) As Integer
        Dim nx4, i, j, l2, lla, k, nf1 As Integer

        ' Example: this region's bottom edge 1 against a neighbour's top edge 3 gives l1(1,3) = 1,
        ' since both run from column 1 to ncol. Edge 1 against the neighbour's edge 1 gives -1, so
        ' positions are read from the far end.
        l1(1, 1) = -1 : l1(2, 1) = 1 : l1(3, 1) = 1 : l1(4, 1) = -1
        l1(1, 2) = 1 : l1(2, 2) = -1 : l1(3, 2) = -1 : l1(4, 2) = 1
        l1(1, 3) = 1 : l1(2, 3) = -1 : l1(3, 3) = -1 : l1(4, 3) = 1
        l1(1, 4) = -1 : l1(2, 4) = 1 : l1(3, 4) = 1 : l1(4, 4) = -1

        ' nx4 is the last node number handed out; numbering continues across regions.
        ne = 0 : np = 0 : nx4 = 0
        For inrg = 1 To INRG1

            ' felx and fely are this region's eight coarse node coordinates in NDN1 order,
            ' matching shape functions fn(1)..fn(8).
            For i = 1 To 8
                nf1 = NDN1(inrg, i)
                felx(i) = XP(nf1) : fely(i) = YP(nf1)
            Next
            ' Row spacing in the natural coordinate, with ksi going from +1 at row 1 down to -1 at
            ' row nrow. Example: nrow = 5 gives ksiStep = 0.5 and ksi = 1, 0.5, 0, -0.5, -1. nrow and
            ' ncol must be at least 2, or the spacing divides by zero.
            Dim ksiStep As Single = 2.0 / (nrow(inrg) - 1)
            Dim itaStep As Single = 2.0 / (ncol(inrg) - 1)
            For i = 1 To nrow(inrg)
                Dim ksi As Single = 1.0 - (i - 1) * ksiStep
                For j = 1 To ncol(inrg)
                    Dim ita As Single = -1.0 + (j - 1) * itaStep

                    ' 形状関数の定義
                    fn(1) = -0.25 * (1 - ita) * (1 - ksi) * (ita + ksi + 1)
                    fn(2) = 0.5 * (1 - ita ^ 2) * (1 - ksi)
                    fn(3) = 0.25 * (1 + ita) * (1 - ksi) * (ita - ksi - 1)
                    fn(4) = 0.5 * (1 + ita) * (1 - ksi ^ 2)
                    fn(5) = 0.25 * (1 + ita) * (1 + ksi) * (ita + ksi - 1)
                    fn(6) = 0.5 * (1 - ita ^ 2) * (1 + ksi)
                    fn(7) = 0.25 * (1 - ita) * (1 + ksi) * (ksi - ita - 1)
                    fn(8) = 0.5 * (1 - ita) * (1 - ksi ^ 2)

                    ' 座標の初期化
                    fxg(i, j) = 0
                    fyg(i, j) = 0
                    ' x座標とy座標の補完計算
                    For k = 1 To 8
                        fxg(i, j) += felx(k) * fn(k)
                        fyg(i, j) += fely(k) * fn(k)
                    Next
                    ' 初期値の代入
                    fgx(i, j) = 0
                Next j
            Next i
            ' Stitching: for each edge whose neighbour has a lower region number, and so is
            ' already generated, find which of the neighbour's edges points back here (lla). The
            ' neighbour's stored edge numbers are then copied onto this region's matching boundary
            ' row or column. Neighbours with higher numbers copy from this region later instead.
            For j = 1 To 4
                l2 = jt1(inrg, j)
                If l2 > 0 Then
                    If l2 < inrg Then
                        For i = 1 To 4
                            If jt1(l2, i) = inrg Then
                                lla = i
                                Exit For
                            End If
                        Next
                        ' k is the number of points along edge j. Edges 2 and 4 run down a column
                        ' (nrow points) and edges 1 and 3 along a row (ncol points). Both regions
                        ' must have the same count there, which PropagateDivisionConsistency keeps
                        ' in step in the grid.
                        k = If((j = 2 Or j = 4), nrow(inrg), ncol(inrg))
                        Dim num As Integer = l1(j, lla)
                        ' A reversed edge starts reading the neighbour's list at position k and
                        ' steps by -1. Example: k = 4 and num = -1 read positions 4, 3, 2, 1.
                        Dim incrm = If(num = -1, k, 1)
                        For i = 1 To k
                            Select Case j
                                Case 1 : fgx(nrow(inrg), i) = fms(l2, lla, incrm)
                                Case 2 : fgx(i, ncol(inrg)) = fms(l2, lla, incrm)
                                Case 3 : fgx(1, i) = fms(l2, lla, incrm)
                                Case 4 : fgx(i, 1) = fms(l2, lla, incrm)
                            End Select
                            incrm += num
                        Next
                    End If
                End If
            Next
            ' Points still 0 are new and are numbered in row-major order. Shared points keep the
            ' neighbour's number but get this region's interpolated coordinates, which coincide
            ' when both regions use the same coarse nodes on that edge.
            For i = 1 To nrow(inrg)
                For j = 1 To ncol(inrg)
                    If fgx(i, j) = 0 Then
                        nx4 += 1
                        fgx(i, j) = nx4
                    End If
                    Dim gp As Integer = CInt(fgx(i, j))
                    xx(gp) = CSng(fxg(i, j))
                    yy(gp) = CSng(fyg(i, j))
                    ' np ends as the largest node number used.
                    np = Math.Max(np, gp)
                Next
            Next

            ' Records this region's edge numbers in the same position order the stitching above
            ' reads: edges 1 and 3 by column, edges 2 and 4 by row.
            For i = 1 To ncol(inrg)
                fms(inrg, 1, i) = fgx(nrow(inrg), i)
                fms(inrg, 3, i) = fgx(1, i)
            Next
            For i = 1 To nrow(inrg)
                fms(inrg, 2, i) = fgx(i, ncol(inrg))
                fms(inrg, 4, i) = fgx(i, 1)
            Next

            ' One element per grid cell, with corners counter-clockwise in the (ita, ksi) plane:
            ' lower-left (row i+1, column j), lower-right, upper-right, upper-left. Example: nrow
            ' = 3 and ncol = 4 give 12 points and (3-1)*(4-1) = 6 elements.
            For i = 1 To nrow(inrg) - 1
                For j = 1 To ncol(inrg) - 1
                    ne += 1
                    ii(ne) = CInt(fgx(i + 1, j))
                    jj(ne) = CInt(fgx(i + 1, j + 1))
                    kk(ne) = CInt(fgx(i, j + 1))
                    ll(ne) = CInt(fgx(i, j))
                    mm(ne) = matnoArr(inrg)
                Next
            Next
        Next

        ' Uses whatever sx, sy, xoff and yoff the last ScaleSet produced; the mesh menu handlers
        ' call ScaleSet again afterward.
        For i = 1 To np
            xxg(i) = sx * xx(i) + xoff
            yyg(i) = sy * yy(i) + yoff
        Next

        '節点と要素の再ナンバリング
        Collins_BandwidthReduction_Quad()
    End Sub


    ''' <summary>
    ''' Copies the grids back into the arrays, addressing each row by the number in its own number
    ''' column rather than by its position. New-row placeholders are skipped.
    ''' </summary>
    Private Sub UpdateFromGrids()
        Dim i As Integer, nodeNo As Integer, colIndex As Integer

        For i = 0 To dgvNodes.Rows.Count - 1
            If Not dgvNodes.Rows(i).IsNewRow Then
                nodeNo = CInt(dgvNodes.Rows(i).Cells("NodeNo").Value)
                XP(nodeNo) = CSng(dgvNodes.Rows(i).Cells("X").Value)
                YP(nodeNo) = CSng(dgvNodes.Rows(i).Cells("Y").Value)
            End If
        Next

        For i = 0 To dgvRegionConn.Rows.Count - 1
            If Not dgvRegionConn.Rows(i).IsNewRow Then
                Dim reg_no As Integer = CInt(dgvRegionConn.Rows(i).Cells("RegionNo").Value)
                For colIndex = 1 To 4
                    ' Cells 1..4 are the Bottom, Right, Top and Left columns, giving jt1 edges
                    ' 1..4.
                    jt1(reg_no, colIndex) = CInt(dgvRegionConn.Rows(i).Cells(colIndex).Value)
                Next
            End If
        Next

        Dim regionNo As Integer
        For i = 0 To dgvRegion.Rows.Count - 1
            If Not dgvRegion.Rows(i).IsNewRow Then
                regionNo = CInt(dgvRegion.Rows(i).Cells("RegionNo").Value)
                ' 材料番号
                matnoArr(regionNo) = CInt(dgvRegion.Rows(i).Cells("MaterialNo").Value)

                ' 分割数
                nrow(regionNo) = CInt(dgvRegion.Rows(i).Cells("NRows").Value)
                ncol(regionNo) = CInt(dgvRegion.Rows(i).Cells("NCols").Value)

                ' 節点番号（Ndn1〜8）
                For colIndex = 1 To 8
                    NDN1(regionNo, colIndex) = CInt(dgvRegion.Rows(i).Cells("Ndn" & colIndex).Value)
                Next
            End If
        Next

        For i = 0 To dgvMaterial.Rows.Count - 1
            If Not dgvMaterial.Rows(i).IsNewRow Then
                Dim materialNo As Integer = CInt(dgvMaterial.Rows(i).Cells("MaterialNo").Value)
                ee(materialNo) = CSng(dgvMaterial.Rows(i).Cells("縦弾性係数").Value)
                pp(materialNo) = CSng(dgvMaterial.Rows(i).Cells("ポアソン比").Value)
                hh(materialNo) = CSng(dgvMaterial.Rows(i).Cells("厚さ").Value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resets the counts and the constraint and load state before a file is loaded. Coordinate and
    ''' element arrays keep their old values, but every loop reads only up to the reset counts.
    ''' </summary>
    Private Sub ClearAllVariables()
        ' データ関連
        np = 0
        ne = 0
        nm = 0
        np2 = 0
        Array.Clear(ifix, 0, ifix.Length)     ' 節点拘束（変形なし）
        Array.Clear(tu, 0, tu.Length)     ' 節点強制変位
        Array.Clear(tf, 0, tf.Length)     ' 外力

        ' 境界条件（拘束・荷重）
        Array.Clear(ibound, 0, ibound.Length)
        Array.Clear(iload, 0, iload.Length)
        nbound = 0
        nload = 0
        nfix = 0
        nf = 0
        INBP = 0
        INRG1 = 0
        ' 描画モード・選択状態
        name0 = ""
        DrawMode = ""
        CurrentMode = ""
    End Sub

    ''' <summary>
    ''' Fits the coarse nodes into the central 80% of the PictureBox, leaving 10% margins, with the
    ''' same scale on both axes. It then refreshes the screen arrays XPG/YPG for the coarse nodes
    ''' and xxg/yyg for the mesh.
    ''' </summary>
    Private Sub ScaleSet()
        Dim gxm As Single = 0.1 * PictureBox1.Width
        Dim gym As Single = 0.1 * PictureBox1.Height
        Dim gxx As Single = 0.9 * PictureBox1.Width
        Dim gyy As Single = 0.9 * PictureBox1.Height
        Dim maxd As Single
        Dim xrmax, xrmin, yrmax, yrmin As Single
        ''グラフ軸の最大，最小を求める。

        xrmax = XP(1) : yrmax = YP(1)
        xrmin = XP(1) : yrmin = YP(1)

        For i = 2 To INBP
            If XP(i) > xrmax Then xrmax = XP(i)
            If YP(i) > yrmax Then yrmax = YP(i)
            If XP(i) < xrmin Then xrmin = XP(i)
            If YP(i) < yrmin Then yrmin = YP(i)
        Next
        '図形の大きさ
        maxd = Math.Abs(xrmax - xrmin)
        If Math.Abs(yrmax - yrmin) > maxd Then maxd = Math.Abs(yrmax - yrmin)
        ' A model with no extent on either axis ends the program.
        If maxd = 0 Then
            MessageBox.Show("図形の大きさがゼロです．プログラムを終了します．")
            'VB終了
            End
        End If
        '最大値，最小値が等しい場合，差をつける。
        If yrmax - yrmin = 0 Then yrmax = yrmin + 0.0001
        If xrmax - xrmin = 0 Then xrmax = xrmin + 0.0001

        ' These map xrmin to gxm and xrmax to gxx, and yrmin to gyy (bottom) and yrmax to gym
        ' (top). sy comes out negative, so y points up on screen.
        sx = (gxx - gxm) / (xrmax - xrmin)
        xoff = (gxm * xrmax - gxx * xrmin) / (xrmax - xrmin)
        sy = (gym - gyy) / (yrmax - yrmin)
        yoff = (gyy * yrmax - gym * yrmin) / (yrmax - yrmin)

        ' Keeps the aspect ratio by giving both axes the smaller magnitude and centring the other
        ' axis. Example: a 500 x 300 box and a 10 x 10 model give sx = 400/10 = 40 and sy =
        ' -240/10 = -24. sx then becomes 24 and xoff = 250 - 24*5 = 130, so x runs from 130 to
        ' 370.
        If Math.Abs(sx) < Math.Abs(sy) Then
            If sy < 0 Then sy = -Math.Abs(sx)
            If sy > 0 Then sy = Math.Abs(sx)
            yoff = (gym + gyy) / 2 - sy * (yrmax + yrmin) / 2
        End If
        If Math.Abs(sy) < Math.Abs(sx) Then
            If sx < 0 Then sx = -Math.Abs(sy)
            If sx > 0 Then sx = Math.Abs(sy)
            xoff = (gxm + gxx) / 2 - sx * (xrmax + xrmin) / 2
        End If

        For i = 1 To INBP
            XPG(i) = XP(i) * sx + xoff
            YPG(i) = YP(i) * sy + yoff
        Next

        For i = 1 To np
            xxg(i) = xx(i) * sx + xoff
            yyg(i) = yy(i) * sy + yoff
        Next

    End Sub
    ''' <summary>
    ''' Renumbers mesh nodes by reverse Cuthill-McKee ordering to narrow the bandwidth. It builds
    ''' node adjacency from element sides, then runs a breadth-first search from each unvisited node
    ''' in order of increasing degree, enqueueing neighbours by increasing degree, and reverses the
    ''' visiting order. Coordinates and element connectivity are rewritten in place, so elements
    ''' keep their numbers and materials while their node numbers change.
    ''' </summary>
    Public Sub Collins_BandwidthReduction_Quad()
        ' ステップ1: 隣接リスト生成
        Dim adjacency(np) As List(Of Integer)
        Dim degree(np) As Integer
        Dim visited(np) As Boolean
        For i As Integer = 1 To np
            adjacency(i) = New List(Of Integer)
            visited(i) = False
        Next

        ' edges を adjacency に変換
        For i As Integer = 1 To ne
            Dim nodes As Integer() = {ii(i), jj(i), kk(i), ll(i)}
            For j As Integer = 0 To 3
                Dim u As Integer = nodes(j)
                Dim v As Integer = nodes(((j + 1) Mod 4)) ' 0-1, 1-2, 2-3, 3-0
                If Not adjacency(u).Contains(v) Then adjacency(u).Add(v)
                If Not adjacency(v).Contains(u) Then adjacency(v).Add(u)
            Next
        Next

        ' 次数（degree）の計算
        For i As Integer = 1 To np
            degree(i) = adjacency(i).Count
        Next

        ' ステップ2: 開始節点（最小次数）
        Dim sortedNodes = Enumerable.Range(1, np).OrderBy(Function(n) degree(n)).ToList()
        Dim newOrder As New List(Of Integer)
        Dim queue As New Queue(Of Integer)

        For Each startNode In sortedNodes
            If Not visited(startNode) Then
                queue.Enqueue(startNode)
                visited(startNode) = True

                While queue.Count > 0
                    Dim u = queue.Dequeue()
                    newOrder.Add(u)

                    ' 未訪問の隣接節点を次数順に並べてキューに追加
                    Dim neighbors = adjacency(u).Where(Function(v) Not visited(v)) _
                                    .OrderBy(Function(v) degree(v)).ToList()
                    For Each v In neighbors
                        visited(v) = True
                        queue.Enqueue(v)
                    Next
                End While
            End If
        Next

        ' ステップ3: 逆順化
        newOrder.Reverse()

        ' 新番号の割り当てと節点の更新
        Dim newNumberFor(np) As Integer
        ' After the reversal, position i in newOrder receives number i+1. Each node appears in
        ' newOrder exactly once, so newNumberFor is a permutation of 1..np.
        For i As Integer = 0 To newOrder.Count - 1
            newNumberFor(newOrder(i)) = i + 1
        Next

        ' 座標の更新
        Dim newXX(np), newYY(np) As Single
        ' Coordinates are scattered into a copy first, because writing straight into xx would
        ' overwrite values not yet moved.
        For i As Integer = 1 To np
            Dim ni = newNumberFor(i)
            newXX(ni) = xx(i)
            newYY(ni) = yy(i)
        Next
        Array.Copy(newXX, 1, xx, 1, np)
        Array.Copy(newYY, 1, yy, 1, np)

        ' 有限要素の更新
        For i As Integer = 1 To ne
            ii(i) = newNumberFor(ii(i))
            jj(i) = newNumberFor(jj(i))
            kk(i) = newNumberFor(kk(i))
            ll(i) = newNumberFor(ll(i))
        Next

        ' Screen coordinates follow the permuted model coordinates.
        For i As Integer = 1 To np
            xxg(i) = sx * xx(i) + xoff
            yyg(i) = sy * yy(i) + yoff
        Next

    End Sub
    ''' <summary>
    ''' Draws each region as the closed loop through its eight coarse nodes in NDN1 order. Each node
    ''' gets its number and a small circle, and the region number appears in brackets at the average
    ''' of the eight points. Sizes derive from the PictureBox width and are scaled by zoomFactor
    ''' along with everything else.
    ''' </summary>
    Private Sub Coarsemesh(g As Graphics)
        '粗要素図形の表示
        Dim font As New Font("MS UI Gothic", 10)
        Dim brush As New SolidBrush(Color.Black)
        Dim circlePen As New Pen(Color.Black)
        Dim x, y, y1, x1 As Single
        Dim xint, yint As Single
        Dim ix, jx, i, k1, inrg As Integer
        Dim r As Single = 0.006 * PictureBox1.Width
        Dim thickPen As New Pen(Color.Black, 1.5F)  ' ← 1.5ピクセル厚い線（デフォルトより太い）

        For inrg = 1 To INRG1
            xint = 0 : yint = 0
            For i = 1 To 8
                ' ix wraps from 8 back to 1, so the last segment closes the loop.
                ix = i + 1 : If ix > 8 Then ix = 1
                jx = NDN1(inrg, i) : k1 = NDN1(inrg, ix)
                x = XPG(jx) : y = YPG(jx)
                x1 = XPG(k1) : y1 = YPG(k1)

                ' 節点番号の表示
                g.DrawString(jx.ToString(), font, brush, x, y)

                ' 節点を小さな円で描く（サイズ固定）
                g.DrawEllipse(circlePen, x - r, y - r, r * 2, r * 2)

                ' 線を描く（ペン太さ固定）
                g.DrawLine(thickPen, x, y, x1, y1)
                xint += x : yint += y
            Next
            g.DrawString("(" & inrg.ToString() & ")", font, brush, (xint) / 8, (yint) / 8)
        Next
        font.Dispose() : brush.Dispose() : circlePen.Dispose() : thickPen.Dispose()
    End Sub
    ''' <summary>
    ''' Commits any edits still open in the grids and reads them into the arrays. For data not
    ''' opened from a file, it first shows the coarse regions for confirmation. It then meshes,
    ''' rescales, renumbers and shows the mesh.
    ''' </summary>
    Private Sub メッシュ分割ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles メッシュ分割ToolStripMenuItem.Click
        ' ▼▼ DGV編集を先に「確定」させるおまじない ▼▼
        dgvBasic.EndEdit()
        dgvNodes.EndEdit()
        dgvRegionConn.EndEdit()
        dgvRegion.EndEdit()
        dgvMaterial.EndEdit()
        ' -------------------------
        変位拘束ToolStripMenuItem.Enabled = True
        荷重ToolStripMenuItem.Enabled = True
        表示ToolStripMenuItem.Enabled = True

        ' まず、ファイルがある場合に限らず Grid の内容を最優先で採用する
        If Not LoadFromGrid() Then
            MsgBox("DGVデータの読み取りに失敗しました。", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' ファイルから開いていない時だけ、図形確認を表示する
        If Fileflag = False Then
            ' Invalidate only queues a repaint; the modal question box that follows processes it,
            ' so the coarse regions are visible while the user decides.
            ScaleSet()
            DrawMode = "CoarseMesh"
            PictureBox1.Invalidate()
            Dim result = MessageBox.Show("領域図形正しいですか？", "領域の確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = DialogResult.No Then
                MessageBox.Show("データを確認して下さい。", "確認")
                Exit Sub ' 「いいえ」を選んだら処理を中断
            End If
        End If

        ' フラグ関係なく、メッシュを生成する
        Meshgenerate()
        ' ScaleSet refits the view to the coarse nodes before the renumbering recomputes xxg and
        ' yyg with that scale.
        ScaleSet()
        Collins_BandwidthReduction_Quad()
        DrawMode = "MeshDraw"
        PictureBox1.Invalidate()
    End Sub
    ''' <summary>
    ''' Reads the grids by row position: row i-1 supplies number i, and the first dgvBasic row gives
    ''' the three counts. A missing row or a cell that cannot be converted raises an exception,
    ''' which is reported and returns False. Arrays filled before the failure keep their new values.
    ''' </summary>
    Private Function LoadFromGrid() As Boolean
        Try
            '基本データ
            INRG1 = CInt(dgvBasic.Rows(0).Cells("ColRegion").Value)
            INBP = CInt(dgvBasic.Rows(0).Cells("ColNodes").Value)
            nm = CInt(dgvBasic.Rows(0).Cells("ColMaterial").Value)

            '節点データ
            For i As Integer = 1 To INBP
                XP(i) = CSng(dgvNodes.Rows(i - 1).Cells("X").Value)
                YP(i) = CSng(dgvNodes.Rows(i - 1).Cells("Y").Value)
            Next

            '領域接続データ
            For regionNo As Integer = 1 To INRG1
                jt1(regionNo, 1) = CInt(dgvRegionConn.Rows(regionNo - 1).Cells("Bottom").Value)
                jt1(regionNo, 2) = CInt(dgvRegionConn.Rows(regionNo - 1).Cells("Right").Value)
                jt1(regionNo, 3) = CInt(dgvRegionConn.Rows(regionNo - 1).Cells("Top").Value)
                jt1(regionNo, 4) = CInt(dgvRegionConn.Rows(regionNo - 1).Cells("Left").Value)
            Next

            '領域分割データ
            For i As Integer = 1 To INRG1
                matnoArr(i) = CInt(dgvRegion.Rows(i - 1).Cells("MaterialNo").Value)
                nrow(i) = CInt(dgvRegion.Rows(i - 1).Cells("NRows").Value)
                ncol(i) = CInt(dgvRegion.Rows(i - 1).Cells("NCols").Value)
                For j As Integer = 1 To 8
                    NDN1(i, j) = CInt(dgvRegion.Rows(i - 1).Cells("Ndn" & j).Value)
                Next
            Next

            '材料データ
            For i As Integer = 1 To nm
                ee(i) = CSng(dgvMaterial.Rows(i - 1).Cells("縦弾性係数").Value)
                pp(i) = CSng(dgvMaterial.Rows(i - 1).Cells("ポアソン比").Value)
                hh(i) = CSng(dgvMaterial.Rows(i - 1).Cells("厚さ").Value)
            Next

            Return True
        Catch ex As Exception
            MessageBox.Show("DGV読み込み中にエラー: " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Fills each element with its material colour and outlines it, then draws red triangles for
    ''' fixed directions and blue arrows for nodal forces, scaled to the largest force. Node and
    ''' element counts go to the status bar. Clear paints the whole surface white first.
    ''' </summary>
    Private Sub MeshDraw(g As Graphics)
        g.Clear(Color.White)

        ' -----------------------------
        ' カラーパレットの生成（1〜30番に色を割当）
        ' -----------------------------
        Dim maxNo As Integer = 30
        Dim brushes(maxNo) As Brush

        ' Builds thirty hues 12 degrees apart starting at 180, from a hue sector and fraction much
        ' like HSV, with channel values between 100 and 230. Example: material 1 has hue 180,
        ' sector 3 and f = 0, so q = 230 and the colour is (100, 230, 230).
        For i As Integer = 1 To maxNo
            Dim hue = ((i - 1) * (360.0 / maxNo) + 180) Mod 360
            Dim hueSector = CInt(Math.Floor(hue / 60)) Mod 6
            Dim f = hue / 60 - Math.Floor(hue / 60)
            Dim vCenter As Integer = 230
            Dim vMin As Integer = 100
            Dim p = vMin
            Dim q = CInt(vCenter * (1 - f * 0.5))
            Dim t = CInt(vCenter * (1 - (1 - f) * 0.5))

            Dim color As Color
            Select Case hueSector
                Case 0 : color = Color.FromArgb(vCenter, t, p)
                Case 1 : color = Color.FromArgb(q, vCenter, p)
                Case 2 : color = Color.FromArgb(p, vCenter, t)
                Case 3 : color = Color.FromArgb(p, q, vCenter)
                Case 4 : color = Color.FromArgb(t, p, vCenter)
                Case Else : color = Color.FromArgb(vCenter, p, q)
            End Select
            brushes(i) = New SolidBrush(color)
        Next

        ' -----------------------------
        ' 要素描画（材料番号に応じて色を決定）
        ' -----------------------------
        For k1 = 1 To ne
            Dim i1 = ii(k1), j1 = jj(k1), k2 = kk(k1), l1 = ll(k1)
            Dim x1 = xxg(i1), y1 = yyg(i1)
            Dim x2 = xxg(j1), y2 = yyg(j1)
            Dim x3 = xxg(k2), y3 = yyg(k2)
            Dim x4 = xxg(l1), y4 = yyg(l1)
            Dim pts As PointF() = {
                New PointF(x1, y1),
                New PointF(x2, y2),
                New PointF(x3, y3),
                New PointF(x4, y4)
            }
            Dim matNo = mm(k1)

            ' 色の塗り：パレット範囲内の番号なら指定された色、それ以外は透過
            If matNo >= 1 AndAlso matNo <= maxNo Then
                g.FillPolygon(brushes(matNo), pts)
            End If
            g.DrawPolygon(Pens.Black, pts)

        Next
        For i As Integer = 1 To maxNo
            brushes(i).Dispose()
        Next

        ' -----------------------------
        ' 節点拘束（変形なし）描画
        ' -----------------------------
        Dim rr As Single = 0.012 * PictureBox1.Width
        ' Each constraint triangle has its apex at the node and a 40-degree opening with sides of
        ' length rr. It opens to the left of the node for a fixed x and below it for a fixed y.
        For inode As Integer = 1 To np
            Dim x = xxg(inode), y = yyg(inode)
            Dim ifx = ifix(2 * inode - 1), ify = ifix(2 * inode)
            If ifx = 1 Then
                Dim x1 As Single = x - rr * Math.Cos(Math.PI / 9)
                Dim y1 As Single = y + rr * Math.Sin(Math.PI / 9)
                Dim x2 As Single = x - rr * Math.Cos(Math.PI / 9)
                Dim y2 As Single = y - rr * Math.Sin(Math.PI / 9)
                g.DrawLine(Pens.Red, x, y, x1, y1)
                g.DrawLine(Pens.Red, x1, y1, x2, y2)
                g.DrawLine(Pens.Red, x2, y2, x, y)
            End If
            If ify = 1 Then
                Dim x1 As Single = x + rr * Math.Sin(Math.PI / 9)
                Dim y1 As Single = y + rr * Math.Cos(Math.PI / 9)
                Dim x2 As Single = x - rr * Math.Sin(Math.PI / 9)
                Dim y2 As Single = y + rr * Math.Cos(Math.PI / 9)
                g.DrawLine(Pens.Red, x, y, x1, y1)
                g.DrawLine(Pens.Red, x1, y1, x2, y2)
                g.DrawLine(Pens.Red, x2, y2, x, y)
            End If
        Next

        ' -----------------------------
        ' 力ベクトル描画（色付き）
        ' -----------------------------
        Dim max_f As Single = 0
        ' Arrow length is rr1 times force over the largest force, so the largest force draws 4% of
        ' the picture width. Screen y grows downward, so fy is subtracted and theta is the negated
        ' angle.
        Dim rr1 As Single = 0.04 * PictureBox1.Width
        For inode = 1 To np
            Dim fx = tf(2 * inode - 1), fy = tf(2 * inode)
            Dim fsize As Single = Math.Sqrt(fx * fx + fy * fy)
            If fsize > max_f Then max_f = fsize
        Next

        If max_f <> 0 Then
            For inode = 1 To np
                Dim x = xxg(inode), y = yyg(inode)
                Dim fx = tf(2 * inode - 1), fy = tf(2 * inode)
                Dim fsize As Single = Math.Sqrt(fx * fx + fy * fy)
                If fsize <> 0 Then
                    Dim r As Single = rr1 * fsize / max_f
                    Dim x2 As Single = x + r * fx / fsize
                    Dim y2 As Single = y - r * fy / fsize
                    Dim theta As Single = -Math.Atan2(fy, fx)
                    ' The arrowhead is two strokes of 0.35 r, 15 degrees either side of the shaft,
                    ' pointing back from the tip.
                    Dim x3 As Single = x2 - 0.35 * r * Math.Cos(theta + Math.PI * 15 / 180)
                    Dim y3 As Single = y2 - 0.35 * r * Math.Sin(theta + Math.PI * 15 / 180)
                    Dim x4 As Single = x2 - 0.35 * r * Math.Cos(theta - Math.PI * 15 / 180)
                    Dim y4 As Single = y2 - 0.35 * r * Math.Sin(theta - Math.PI * 15 / 180)
                    g.DrawLine(Pens.Blue, x, y, x2, y2)
                    g.DrawLine(Pens.Blue, x2, y2, x3, y3)
                    g.DrawLine(Pens.Blue, x2, y2, x4, y4)
                End If
            Next
        End If
        ' 節点数と要素数の情報を表示
        ' 描画を直接ではなくステータスバーに表示
        ToolStripStatusLabel1.Text = Space(140) & "節点数=" & np.ToString() & " , " & "要素数=" & ne.ToString()
    End Sub
    ''' <summary>
    ''' Writes the element and node counts at the top right of the given Graphics over a white
    ''' background, then disposes that Graphics, so it must be the last drawing done with it.
    ''' </summary>
    Private Sub ShowMeshInfoOnPictureBox(g As Graphics)
        ' 表示内容を定義
        Dim font As New Font("MS UI Gothic", 10)
        Dim brush As New SolidBrush(Color.Black)

        Dim noMeshLine As String = "要素数 = " & ne.ToString()
        Dim noNodeLine As String = "節点数 = " & np.ToString()

        ' テキストサイズを計測
        Dim sizeMeshLine As SizeF = g.MeasureString(noMeshLine, font)
        Dim sizeNodeLine As SizeF = g.MeasureString(noNodeLine, font)

        ' 右上にテキストを配置する位置を計算
        Dim textWidth As Single = Math.Max(sizeMeshLine.Width, sizeNodeLine.Width)
        Dim xPos As Single = PictureBox1.Width - textWidth - 10  ' 少し内側に寄せる
        Dim yPos1 As Single = 10
        Dim yPos2 As Single = yPos1 + sizeMeshLine.Height + 2 ' 行間2

        ' PictureBox の現在の描画状態を変更せずに文字列を描画
        g.FillRectangle(Brushes.White, xPos, yPos1, textWidth + 4, sizeMeshLine.Height + sizeNodeLine.Height + 6) ' 背景塗りつぶし
        g.DrawString(noMeshLine, font, brush, xPos, yPos1)
        g.DrawString(noNodeLine, font, brush, xPos, yPos2)

        ' 描画終了
        g.Dispose()
    End Sub
    ''' <summary>
    ''' Labels every node at its screen position. Text is scaled by the Paint transform too, so
    ''' smaller fonts are chosen once zoomFactor reaches 4 and again at 7.
    ''' </summary>
    Private Sub NodeNumberDraw(g As Graphics)
        ' 節点数の表示
        Dim font As New Font("Century", 8)
        Dim font6 As New Font("Century", 6)
        Dim font4 As New Font("Century", 4)
        Dim y, x As Single
        Dim k As Integer
        For k = 1 To np
            x = xxg(k)
            y = yyg(k)
            If zoomFactor < 4 Then
                g.DrawString(Str(k), font, Brushes.Blue, x, y)
            ElseIf zoomFactor < 7 Then
                g.DrawString(Str(k), font6, Brushes.Blue, x, y)
            Else
                g.DrawString(Str(k), font4, Brushes.Blue, x, y)
            End If
        Next
        font.Dispose() : font6.Dispose() : font4.Dispose()
    End Sub
    ''' <summary>
    ''' Labels each element at the mean of its four corner positions, shifted up and left by one
    ''' eighth of the label size measured in the form's font. Fonts shrink once zoomFactor reaches 3
    ''' and again at 7.
    ''' </summary>
    Private Sub ElementNumberDraw(g As Graphics)
        ' 要素数の表示
        Dim font As New Font("Century", 8)
        Dim font6 As New Font("Century", 6)
        Dim font4 As New Font("Century", 4)
        Dim x1, x2, x3, x4, y1, y2, y3, y4 As Single
        Dim xelem, yelem As Single
        Dim k1 As Integer
        For k1 = 1 To ne
            x1 = xxg(ii(k1)) : y1 = yyg(ii(k1))
            x2 = xxg(jj(k1)) : y2 = yyg(jj(k1))
            x3 = xxg(kk(k1)) : y3 = yyg(kk(k1))
            x4 = xxg(ll(k1)) : y4 = yyg(ll(k1)) '要素頂点座標
            ' 要素中心座標を求める（頂点座標の平均）
            xelem = (x1 + x2 + x3 + x4) / 4.0
            yelem = (y1 + y2 + y3 + y4) / 4.0
            ' 要素番号の文字列を作成
            Dim elemText As String = k1.ToString()
            ' 文字列のサイズを取得（中心に描画するため）
            Dim textSize As SizeF = g.MeasureString(elemText, Me.Font)

            ' 中心に描画するため、文字列のサイズ分をずらす
            xelem -= textSize.Width / 8
            yelem -= textSize.Height / 8

            ' 要素番号を描画
            If zoomFactor < 3 Then
                g.DrawString(Str(k1), font, Brushes.Red, xelem, yelem)
            ElseIf zoomFactor < 7 Then
                g.DrawString(Str(k1), font6, Brushes.Red, xelem, yelem)
            Else
                g.DrawString(Str(k1), font4, Brushes.Red, xelem, yelem)
            End If

        Next k1
        font.Dispose() : font6.Dispose() : font4.Dispose()
    End Sub
    ''' <summary>
    ''' Runs the same sequence as メッシュ分割, but ends in the mode that also draws node and element
    ''' numbers.
    ''' </summary>
    Private Sub メッシュ分割節点番号表示ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles メッシュ分割節点番号表示ToolStripMenuItem.Click
        ' ▼▼ DGV編集を先に「確定」させるおまじない ▼▼
        dgvBasic.EndEdit()
        dgvNodes.EndEdit()
        dgvRegionConn.EndEdit()
        dgvRegion.EndEdit()
        dgvMaterial.EndEdit()
        ' -------------------------
        変位拘束ToolStripMenuItem.Enabled = True
        荷重ToolStripMenuItem.Enabled = True
        表示ToolStripMenuItem.Enabled = True

        ' まず、ファイルがある場合に限らず Grid の内容を最優先で採用する
        If Not LoadFromGrid() Then
            MsgBox("DGVデータの読み取りに失敗しました。", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' ファイルから開いていない時だけ、図形確認を表示する
        If Fileflag = False Then
            ScaleSet()
            DrawMode = "CoarseMesh"
            PictureBox1.Invalidate()
            Dim result = MessageBox.Show("領域図形正しいですか？", "領域の確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = DialogResult.No Then
                MessageBox.Show("データを確認して下さい。", "確認")
                Exit Sub ' 「いいえ」を選んだら処理を中断
            End If
        End If

        ' フラグ関係なく、メッシュを生成する
        Meshgenerate()
        ScaleSet()
        Collins_BandwidthReduction_Quad()
        DrawMode = "MeshandNodeDraw"
        PictureBox1.Invalidate()
    End Sub
    ''' <summary>
    ''' Clears both constraint flags, prescribed displacements and ibound for nodes 1..np and resets
    ''' the counts, so later selections rebuild ibound from empty.
    ''' </summary>
    Private Sub 変位拘束全解除ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 変位拘束全解除ToolStripMenuItem.Click
        '変位拘束の解除
        For i As Integer = 1 To np
            ifix(2 * i - 1) = 0
            ifix(2 * i) = 0
            tu(2 * i - 1) = 0
            tu(2 * i) = 0
            ibound(i) = 0
        Next
        nfix = 0 : nbound = 0
        PictureBox1.Invalidate()
    End Sub
    ''' <summary>
    ''' Clears forces and iload for nodes 1..np, and nf and nload restart from zero.
    ''' </summary>
    Private Sub 荷重全解除ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 荷重全解除ToolStripMenuItem.Click
        '荷重の解除
        For i As Integer = 1 To np
            tf(2 * i - 1) = 0
            tf(2 * i) = 0
            iload(i) = 0
        Next
        nf = 0 : nload = 0
        PictureBox1.Invalidate()
    End Sub
    ''' <summary>
    ''' Toggles between the mesh with node and element numbers and the plain mesh.
    ''' </summary>
    Private Sub 節点番号要素番号ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 節点番号要素番号ToolStripMenuItem.Click
        ' チェック状態をトグル
        節点番号要素番号ToolStripMenuItem.Checked = Not 節点番号要素番号ToolStripMenuItem.Checked
        If 節点番号要素番号ToolStripMenuItem.Checked Then
            DrawMode = "NodeandElementDraw"
        Else
            DrawMode = "MeshDraw"
        End If
        PictureBox1.Invalidate() ' PictureBoxの再描画

    End Sub
    Private Sub DrawNodeElement(g As Graphics)
        NodeNumberDraw(g)
        ElementNumberDraw(g)

    End Sub
    Private Sub 境界条件ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 境界条件ToolStripMenuItem.Click
        ' チェック状態をトグル
        境界条件ToolStripMenuItem.Checked = Not 境界条件ToolStripMenuItem.Checked

        If 境界条件ToolStripMenuItem.Checked Then
            DrawMode = "BoundaryConditionDraw"
        Else
            DrawMode = "MeshDraw"
        End If
        PictureBox1.Invalidate() ' PictureBox1.Invalidate() を呼んで再描画
    End Sub
    ''' <summary>
    ''' Draws constraint triangles for the nodes in ibound and force arrows for iload(1..nf), with
    ''' the same shapes and scaling as MeshDraw, which this mode draws first. Here only the listed
    ''' nodes are covered.
    ''' </summary>
    Private Sub BoundaryConditionDraw(g As Graphics)
        Dim j, k, k1 As Integer
        Dim x, y As Single
        Dim tex, maxd, d1, r, nxe, xe, nye As Single
        Dim x1 As Single
        Dim y1 As Single
        Dim x2 As Single
        Dim y2 As Single
        Dim cx1 As Single
        Dim cy1 As Single
        Dim cx2 As Single
        Dim cy2 As Single

        '境界条件図の表示
        '変位拘束の表示
        maxd = 0.04 * PictureBox1.Width
        r = 0.012 * PictureBox1.Width
        For k1 = 1 To nbound
            cx1 = xxg(ibound(k1)) : cy1 = yyg(ibound(k1))
            j = ifix(2 * ibound(k1) - 1) : k = ifix(2 * ibound(k1))
            If j = 1 Then
                x = cx1 - r * Math.Cos(Math.PI / 9) : y = cy1 + r * Math.Sin(Math.PI / 9)
                x1 = cx1 - r * Math.Cos(Math.PI / 9) : y1 = cy1 - r * Math.Sin(Math.PI / 9)
                g.DrawLine(Pens.Red, cx1, cy1, x, y) : g.DrawLine(Pens.Red, x, y, x1, y1) : g.DrawLine(Pens.Red, x1, y1, cx1, cy1)
            End If
            If k = 1 Then
                x = cx1 + r * Math.Sin(Math.PI / 9) : y = cy1 + r * Math.Cos(Math.PI / 9)
                x1 = cx1 - r * Math.Sin(Math.PI / 9) : y1 = cy1 + r * Math.Cos(Math.PI / 9)
                g.DrawLine(Pens.Red, cx1, cy1, x, y) : g.DrawLine(Pens.Red, x, y, x1, y1) : g.DrawLine(Pens.Red, x1, y1, cx1, cy1)
            End If

        Next

        '' 荷重ベクトルの表示
        d1 = 0
        ' d1 is the largest force magnitude among the listed nodes, and arrow lengths are scaled
        ' against it.
        For i = 1 To nf
            nxe = tf(2 * iload(i) - 1)
            nye = tf(2 * iload(i))
            xe = Math.Sqrt(nxe * nxe + nye * nye)
            If xe > d1 Then d1 = xe
        Next
        If d1 <> 0 Then
            For i = 1 To nf
                cx1 = xxg(iload(i)) : cy1 = yyg(iload(i))
                nxe = tf(2 * iload(i) - 1)
                nye = tf(2 * iload(i))
                xe = Math.Sqrt(nxe * nxe + nye * nye)
                If xe <> 0 Then
                    r = maxd * xe / d1
                    cx2 = cx1 + r * nxe / xe
                    cy2 = cy1 - r * nye / xe
                    tex = -Math.Atan2(nye, nxe)
                    x1 = cx2 - 0.35 * r * Math.Cos(tex + Math.PI * 15 / 180)
                    y1 = cy2 - 0.35 * r * Math.Sin(tex + Math.PI * 15 / 180)
                    x2 = cx2 - 0.35 * r * Math.Cos(tex - Math.PI * 15 / 180)
                    y2 = cy2 - 0.35 * r * Math.Sin(tex - Math.PI * 15 / 180)
                    g.DrawLine(Pens.Blue, cx1, cy1, cx2, cy2)
                    g.DrawLine(Pens.Blue, cx2, cy2, x1, y1)
                    g.DrawLine(Pens.Blue, cx2, cy2, x2, y2)

                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes the grid contents as CSV in the order Dataread reads them. First a title line and the
    ''' region, node and material counts, then every row of dgvNodes, dgvRegionConn, dgvRegion and
    ''' dgvMaterial, with no header rows. The counts come from each grid's non-placeholder rows.
    ''' </summary>
    Private Sub 出力ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 出力ToolStripMenuItem.Click
        Dim saveDialog As New SaveFileDialog()
        saveDialog.Filter = "CSVファイル (*.csv)|*.csv"

        If saveDialog.ShowDialog() = DialogResult.OK Then
            Dim filePath = saveDialog.FileName

            Try
                Using writer As New StreamWriter(filePath, False, Encoding.UTF8)

                    writer.WriteLine("Two Dimensional Elastic Problem")

                    ' 行数と列数（有効な行だけ）
                    Dim regionCount = dgvRegion.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow)
                    Dim nodeCount = dgvNodes.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow)
                    Dim materialCount = dgvMaterial.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow)

                    writer.WriteLine($"{regionCount}, {nodeCount}, {materialCount}")

                    ' --- 節点データ ---
                    Dim nodeHeaders = dgvNodes.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText)
                    For Each row As DataGridViewRow In dgvNodes.Rows
                        If row.IsNewRow Then Continue For
                        ' An empty cell becomes an empty field, and cells are joined with a comma
                        ' and two spaces.
                        Dim cells = row.Cells.Cast(Of DataGridViewCell)().Select(Function(c) If(c.Value IsNot Nothing, c.Value.ToString(), ""))
                        writer.WriteLine(String.Join(",  ", cells))
                    Next

                    ' --- 領域接続データ ---
                    Dim regionHeaders = dgvRegionConn.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText)
                    For Each row As DataGridViewRow In dgvRegionConn.Rows
                        If row.IsNewRow Then Continue For
                        Dim cells = row.Cells.Cast(Of DataGridViewCell)().Select(Function(c) If(c.Value IsNot Nothing, c.Value.ToString(), ""))
                        writer.WriteLine(String.Join(",  ", cells))
                    Next

                    ' --- 領域分割データ ---
                    Dim divHeaders = dgvRegion.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText)
                    For Each row As DataGridViewRow In dgvRegion.Rows
                        If row.IsNewRow Then Continue For
                        Dim cells = row.Cells.Cast(Of DataGridViewCell)().Select(Function(c) If(c.Value IsNot Nothing, c.Value.ToString(), ""))
                        writer.WriteLine(String.Join(",  ", cells))
                    Next

                    ' --- 材料データ ---
                    Dim materialHeaders = dgvMaterial.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText)
                    For Each row As DataGridViewRow In dgvMaterial.Rows
                        If row.IsNewRow Then Continue For
                        Dim cells = row.Cells.Cast(Of DataGridViewCell)().Select(Function(c) If(c.Value IsNot Nothing, c.Value.ToString(), ""))
                        writer.WriteLine(String.Join(",  ", cells))
                    Next

                End Using

                MessageBox.Show("すべてのデータをまとめて CSV に出力しました。", "完了", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Catch ex As Exception
                MessageBox.Show("ファイル出力時にエラーが発生しました:" & vbCrLf & ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub
    Private Sub Ver表示ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Ver表示ToolStripMenuItem.Click
    End Sub

    ''' <summary>
    ''' Copies grid values into the arrays by row and column position, so row i supplies number i+1.
    ''' Node X and Y come from columns 1 and 2, edges from 1..4, Ndn1..Ndn8 from 4..11 and material
    ''' values from 1..3. Cells holding DBNull are skipped.
    ''' </summary>
    Public Sub UpdateVariablesFromGrid()
        For i As Integer = 0 To dgvNodes.Rows.Count - 1
            If Not IsDBNull(dgvNodes.Rows(i).Cells(1).Value) Then
                XP(i + 1) = CSng(dgvNodes.Rows(i).Cells(1).Value) ' X座標
            End If
            If Not IsDBNull(dgvNodes.Rows(i).Cells(2).Value) Then
                YP(i + 1) = CSng(dgvNodes.Rows(i).Cells(2).Value) ' Y座標
            End If
        Next

        For i As Integer = 0 To dgvRegionConn.Rows.Count - 1
            For j As Integer = 1 To 4
                If Not IsDBNull(dgvRegionConn.Rows(i).Cells(j).Value) Then
                    jt1(i + 1, j) = CInt(dgvRegionConn.Rows(i).Cells(j).Value) ' 領域接続データ
                End If
            Next
        Next

        For i As Integer = 0 To dgvRegion.Rows.Count - 1
            For j As Integer = 1 To 8
                If Not IsDBNull(dgvRegion.Rows(i).Cells(4 + j - 1).Value) Then
                    NDN1(i + 1, j) = CInt(dgvRegion.Rows(i).Cells(4 + j - 1).Value) ' 領域分割データ
                End If
            Next
        Next

        For i As Integer = 0 To dgvMaterial.Rows.Count - 1
            If Not IsDBNull(dgvMaterial.Rows(i).Cells(1).Value) Then
                ee(i + 1) = CSng(dgvMaterial.Rows(i).Cells(1).Value) ' 材料のヤング率
            End If
            If Not IsDBNull(dgvMaterial.Rows(i).Cells(2).Value) Then
                pp(i + 1) = CSng(dgvMaterial.Rows(i).Cells(2).Value) ' 材料のポアソン比
            End If
            If Not IsDBNull(dgvMaterial.Rows(i).Cells(3).Value) Then
                hh(i + 1) = CSng(dgvMaterial.Rows(i).Cells(3).Value) ' 材料の厚さ
            End If
        Next
    End Sub
    ' 分割数の整合性を担保
    Private Sub dgvRegion_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvRegion.CellValueChanged
        ' Only changes to the division columns start a propagation, and never while a propagation
        ' is writing cells.
        If isUpdating OrElse e.RowIndex < 0 Then Return

        Dim col = dgvRegion.Columns(e.ColumnIndex).Name
        If col = "NRows" OrElse col = "NCols" Then
            Dim regionNo As Integer = CInt(dgvRegion.Rows(e.RowIndex).Cells("RegionNo").Value)

            PropagateDivisionConsistency(regionNo)
        End If
    End Sub
    ''' <summary>
    ''' Walks breadth-first over the regions connected through jt1, starting at the edited one. For
    ''' each edge shared with a region found in the grid, it copies the point count along that edge
    ''' to the neighbour's matching column and queues the neighbour. Neighbours come from jt1 as
    ''' last loaded, not from the current dgvRegionConn cells. Example: region 1's edge 2 (a column,
    ''' nrow points) meets region 2's edge 1 (a row), so setting region 1's NRows to 5 sets region
    ''' 2's NCols to 5.
    ''' </summary>
    Private Sub PropagateDivisionConsistency(startRegion As Integer)
        Dim visited As New HashSet(Of Integer)
        Dim queue As New Queue(Of Integer)
        queue.Enqueue(startRegion)

        isUpdating = True
        Try
            While queue.Count > 0
                Dim currentRegion = queue.Dequeue()
                ' visited stops a region from being expanded twice, which ends the walk when
                ' regions form a cycle.
                If visited.Contains(currentRegion) Then Continue While
                visited.Add(currentRegion)

                Dim currentRowIndex = FindRegionRow(currentRegion)
                If currentRowIndex < 0 Then Continue While

                Dim currentRow = dgvRegion.Rows(currentRowIndex)
                Dim nRowsCurrent = CInt(currentRow.Cells("NRows").Value)
                Dim nColsCurrent = CInt(currentRow.Cells("NCols").Value)

                ' 辺ごとに接続領域を確認
                For edgeIndex = 1 To 4
                    Dim neighborRegion = jt1(currentRegion, edgeIndex)
                    If neighborRegion <= 0 Then Continue For

                    Dim neighborRow = FindRegionRow(neighborRegion)
                    If neighborRow < 0 Then Continue For

                    ' 対応する edge index を探す
                    Dim reverseEdge As Integer = 0
                    For i = 1 To 4
                        If jt1(neighborRegion, i) = currentRegion Then
                            reverseEdge = i
                            Exit For
                        End If
                    Next
                    If reverseEdge = 0 Then Continue For

                    ' 隣接して分割すべきか？
                    Dim currentUsesRows = (edgeIndex = 2 Or edgeIndex = 4)
                    Dim neighborUsesRows = (reverseEdge = 2 Or reverseEdge = 4)

                    Dim newValue As Integer = If(currentUsesRows, nRowsCurrent, nColsCurrent)

                    If currentUsesRows = neighborUsesRows Then
                        ' 辺が平行（方向一致）＝ 同じ値
                        If neighborUsesRows Then
                            dgvRegion.Rows(neighborRow).Cells("NRows").Value = newValue
                        Else
                            dgvRegion.Rows(neighborRow).Cells("NCols").Value = newValue
                        End If
                    Else
                        ' 垂直方向の辺に接続
                        If neighborUsesRows Then
                            dgvRegion.Rows(neighborRow).Cells("NRows").Value = newValue
                        Else
                            dgvRegion.Rows(neighborRow).Cells("NCols").Value = newValue
                        End If
                    End If

                    queue.Enqueue(neighborRegion)
                Next
            End While
        Finally
            isUpdating = False
        End Try
    End Sub

    ' 指定された領域番号に対応するDGV行インデックスを返す
    Private Function FindRegionRow(regionNo As Integer) As Integer
        ' Linear scan; the first matching row wins if a region number repeats.
        For i = 0 To dgvRegion.Rows.Count - 1
            If Not dgvRegion.Rows(i).IsNewRow AndAlso CInt(dgvRegion.Rows(i).Cells("RegionNo").Value) = regionNo Then
                Return i
            End If
        Next
        Return -1 ' 見つからない場合
    End Function

    ''' <summary>
    ''' Writes the mesh, materials, constraints and loads to a fixed temporary file in the
    ''' application folder, then starts the solver executable beside it. Meshes over 100 nodes are
    ''' refused unless the full-version setting is on. The layout is a header of np, nm, ne, nbound
    ''' and nf, followed by np coordinate lines and nm material lines. Then come ne element lines
    ''' (number, four nodes, material), nbound constraint lines (node, x flag, x displacement, y
    ''' flag, y displacement), nf load lines (node, fx, fy) and a closing line.
    ''' </summary>
    Private Sub 保存ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 保存ToolStripMenuItem.Click
        Dim tempPath As String = Application.StartupPath & "\isop4meshresult.tmp"

        '' --- 試用版制限 ---
        ' Check node count here
        If np > 100 AndAlso Not My.Settings.IsFullVersion Then
            MessageBox.Show("節点数が100を超えています。" & vbCrLf &
                            "有償版ライセンスを認証するか、メッシュを粗くしてください。", "試用版制限")
            Exit Sub
        End If

        ' --- ファイル書き出し処理 ---
        FileOpen(2, tempPath, OpenMode.Output)

        ''Grid4v4_isop4ファイルへの書き込み
        Print(2, Format(np, " #### "))
        Print(2, ",  " & nm & ",  ")
        ' ************
        Print(2, Format(ne, ", #### ") & " , ")
        ' ************** 節点拘束の出力 *************
        Print(2, CStr(nbound) & ",  ")
        Print(2, nf & vbCrLf)
        ' ************** 節点座標の出力  *************
        For i = 1 To np
            ' The node number takes a 6-character field, and coordinates use four-digit scientific
            ' notation in 13-character fields.
            Dim s1 As String = Format(i, "####0").PadLeft(6)
            Dim s2 As String = Format(xx(i), "0.0000e+00").PadLeft(13)
            Dim s3 As String = Format(yy(i), "0.0000e+00").PadLeft(13)
            Print(2, s1 & ",  " & s2 & ",  " & s3 & vbCrLf)
        Next
        ' ********* 材料データ書き込み **************
        For i = 1 To nm   '' i は材料番号
            Print(2, CStr(i) & ",  ")
            Print(2, CStr(ee(i)) & ",  ")
            Print(2, CStr(pp(i)) & ",  ")
            Print(2, CStr(hh(i)) & vbCrLf)
        Next
        For i = 1 To ne  '' i は要素番号
            ' Element lines use a 5-wide number, 6-wide node fields and a 2-wide material field.
            Dim outputLine As String = String.Format("{0,5} ,{1,6} ,{2,6} ,{3,6} ,{4,6} , {5,2}",
                                                     i, ii(i), jj(i), kk(i), ll(i), mm(i))
            PrintLine(2, outputLine)

        Next

        ' ************* 節点拘束の書き込み ******************
        For i = 1 To nbound
            Print(2, CStr(ibound(i)) & ",  ")
            Print(2, CStr(ifix(2 * ibound(i) - 1)) & " , ")
            Print(2, Format(tu(2 * ibound(i) - 1), "General Number") & ",  ")
            Print(2, CStr(ifix(2 * ibound(i))) & ",  ")
            Print(2, Format(tu(2 * ibound(i)), "General Number") & vbCrLf)
        Next
        '' 荷重データの書き込み
        For i = 1 To nf
            ' iload(1..nf) are the loaded nodes, kept at the front of iload by the compaction in
            ' PictureBox1_MouseUp.
            Print(2, CStr(iload(i)) & ",  ")
            Print(2, CStr(tf(2 * iload(i) - 1)) & ",  ")
            Print(2, CStr(tf(2 * iload(i))) & vbCrLf)
        Next
        Print(2, "2D FEM analysis by isop41" & vbCrLf)

        FileClose(2)
        ' --- FEM解析を実行する isop41.exe を起動 ---
        Dim isop41ExePath As String = Application.StartupPath & "\isop41.exe"
        ' The solver is started without arguments, and this method does not wait for it to finish.
        If System.IO.File.Exists(isop41ExePath) Then
            Process.Start(isop41ExePath)
        Else
            MessageBox.Show("isop41.exeが見つかりません。")
        End If
    End Sub


    ' Helpメニュー関連
    Private Sub VersionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles VersionToolStripMenuItem.Click
        MessageBox.Show("四辺形メッシュ生成プログラム" & vbCrLf &
                        "     Ver.4 (2026.01)" & vbCrLf &
                        "Copyright (C) by T. Dordelor")
    End Sub

    ''' <summary>
    ''' Full-version status lives in My.Settings and is saved immediately, so the node limit in 保存
    ''' stays lifted on later runs.
    ''' </summary>
    Private Sub ライセンス認証ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ライセンス認証ToolStripMenuItem.Click
        If My.Settings.IsFullVersion Then
            MessageBox.Show("すでに有償版として認証済みです。")
            Exit Sub
        End If

        Dim inputPassword = InputBox("ライセンスキーを入力してください。", "有償版の認証")

        ' ライセンスキーと一致すれば解除
        If inputPassword = "isop4" Then
            My.Settings.IsFullVersion = True
            My.Settings.Save() ' ここが重要：設定を保存する
            MessageBox.Show("認証されました。節点制限を解除します。")

        ElseIf inputPassword = "" Then
            ' キャンセルされたら何もしない
        Else
            MessageBox.Show("パスワードが正しくありません。")
        End If
    End Sub
End Class
