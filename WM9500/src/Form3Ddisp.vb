' Shows a three-dimensional grid of values from a Double(,,) array as instanced cubes or spheres
' in a Direct3D 10 view on the form, optionally with a textured image board. StartDisp stores the
' data, colour source and image settings, derives per-cell colours and sizes, and builds the
' device, effect and buffers; SetData and SetGb later replace the data or colour source and
' re-upload the instance buffer. Every draw goes through RenderScene, and most control events
' first set needsReSize (viewport, buffers, instances, projection) or needsRedrow (camera, zoom,
' light) so RenderScene does that work before drawing. Display settings and window bounds are read
' from a CSV in the user's Documents folder on load and written back on close.
Imports System.IO
Imports System.Math
Imports System.Windows.Media.Media3D
Imports Microsoft.WindowsAPICodePack
Imports Microsoft.WindowsAPICodePack.DirectX
Imports Microsoft.WindowsAPICodePack.DirectX.Direct3D
Imports Microsoft.WindowsAPICodePack.DirectX.Direct3D10
Imports Microsoft.WindowsAPICodePack.DirectX.Controls
Imports Microsoft.WindowsAPICodePack.DirectX.WindowsImagingComponent

Imports Plugin.Logging

Public Class Form3Ddisp
#Region "DispData"
    ''' <summary>
    ''' Cells whose value is not greater than this are skipped: they get no colour, no size and no
    ''' instance.
    ''' </summary>
    Public Const cNoData As Integer = -999
    Private gb As GradientBar
    ''' <summary>
    ''' Indexed (x, y, z); Dat_c and Dat_s are reallocated to the same shape each time they are
    ''' rebuilt.
    ''' </summary>
    Private Dat(,,) As Double           ' Data Save Array
    ''' <summary>
    ''' Per-cell colour from SetMdatColor; SetInstanceDate scales its R, G and B to 0..1.
    ''' </summary>
    Private Dat_c(,,) As System.Drawing.Color   ' Data Color
    ''' <summary>
    ''' Per-cell figure size from SetMdatSize, sent as the w component of each instance position.
    ''' </summary>
    Private Dat_s(,,) As Single         ' Data Size
    Private Xmax As Integer = 0
    Private Ymax As Integer = 0
    Private Zmax As Integer = 0
    ''' <summary>
    ''' Largest of the three dimension lengths; SetMdatSize divides the base size by it, so figures
    ''' shrink as the grid grows.
    ''' </summary>
    Private Dmax As Integer
    Private ImageFilePath As String = ""
    Private ImageSize As Size
    ''' <summary>
    ''' Elements 0 to 2 give the position of cell (0,0,0), element 3 the depth of the image board,
    ''' and elements 4 and 5 the spacing per x and per y index; StartDisp replaces this array with
    ''' the caller's.
    ''' </summary>
    Private AreaPos(5) As Single

#End Region

#Region " Dire3D"
    WithEvents directControl_0 As DirectControl

    Private device As D3DDevice = Nothing
    Private RasterizerState As RasterizerState
    Private swapChain As DirectX.Graphics.SwapChain
    Private renderTargetView As RenderTargetView
    Private depthStencil As Texture2D
    Private depthStencilView As DepthStencilView

    Private textureRV As ShaderResourceView

    ''' <summary>
    ''' Background colour written to the render target at the start of every frame.
    ''' </summary>
    Private clearColor As New DirectX.Graphics.ColorRgba(0.5F, 0.7F, 0.7F, 1.0F)


    ' Shader & Buffer
    Private effect As Effect
    ''' <summary>
    ''' The effect and its variables are loaded once in InitDevice from 3D_Effect.fxo; the matrix
    ''' and vector variables are then written by InitMatrices and RenderScene, the texture variables
    ''' once in InitDevice.
    ''' </summary>
    Private technique As EffectTechnique
    Private vertexLayout As InputLayout
    Private vertexBuffer, instanceBuffer As D3DBuffer
    Private indexBuffer As D3DBuffer
    Private worldVariable, viewVariable, projectionVariable As EffectMatrixVariable
    Private lightVariable As EffectVectorVariable
    Private sRatioVariable As EffectVectorVariable
    Private textureVariable As EffectShaderResourceVariable
    Private TextureSize As Vector4F
    Private TexturePos As Vector4F
    Private TextureSizeVariable, TexturePosVariable As EffectVectorVariable
    ' Matrix & Vector
    Private worldMatrix As Matrix4x4F, viewMatrix As Matrix4x4F, projectionMatrix As Matrix4x4F


    ' Control Variables
    Private needsRedrow As Boolean = False
    ''' <summary>
    ''' needsReSize asks RenderScene to resize the swap chain and rebuild views, instances and
    ''' projection; needsRedrow asks it to recompute camera, zoom and light. RenderScene clears each
    ''' before acting, and both stay set while it returns early (minimized or before Initf), so the
    ''' next render that gets through does the pending work and later events skip their own call.
    ''' </summary>
    Private needsReSize As Boolean = False
    ''' <summary>
    ''' Fill mode for the data figures; RenderScene reapplies it before each instanced draw because
    ''' the photo pass switches to Solid.
    ''' </summary>
    Private FillMode_ As FillMode = FillMode.Solid
    ''' <summary>
    ''' Selects which index range of fig RenderScene instances; StartDisp and cbBox_CheckedChanged
    ''' set it.
    ''' </summary>
    Private FigType As Figure.Kind
    Private fig As Figure             ' Create Figure
    ''' <summary>
    ''' Settings file of thirteen comma-separated fields, in the order written by
    ''' Window_FormClosing.
    ''' </summary>
    Private ReadOnly fName As String = Environment.GetFolderPath(
                        Environment.SpecialFolder.MyDocuments) & "\WM9500\3DDispCond.csv"


    ''' <summary>
    ''' Anchor for drag rotation; MouseMove advances it only along an axis whose angle actually
    ''' changed, so small movements accumulate until they reach a whole step.
    ''' </summary>
    Private P0 As New Point
    ''' <summary>
    ''' Last pitch and yaw used to build the camera, and dZ the last zoom; RenderScene overwrites
    ''' them on each redraw.
    ''' </summary>
    Private dX As Double = 0
    Private dY As Double = 0
    Private dZ As Single = 1

    ' Control Variables
    Private Fpss As Long = 0
    ''' <summary>
    ''' Initf is set only at the end of a successful InitDevice; RenderScene, SetData and SetGb do
    ''' nothing until then. Fpss counts presented frames and is reset by Timer1_Tick.
    ''' </summary>
    Private Initf As Boolean = False

#End Region

#Region "Create Form & Initialize"
    Public Sub New()
        Write("Form3Ddisp:New_0", Level.Errs)

        InitializeComponent()

        Write("Form3Ddisp:New_1", Level.Errs)
    End Sub


    ''' <summary>
    ''' Must run once before SetData or SetGb can take effect. The data and bounds are stored before
    ''' the scroll bars, colours and sizes are derived from them, and fig and Dat_c must exist
    ''' before InitDevice builds the vertex, index and instance buffers. Exceptions are logged, not
    ''' rethrown.
    ''' </summary>
    Public Sub StartDisp(mDat(,,) As Double, mgb As GradientBar, PPath As String, PSize As Size, APos() As Single)

        Try
            Write("StartDisp_00", Level.Errs)
            '''' 3D Disp
            directControl_0 = New DirectX.Controls.DirectControl
            Me.directControl_0.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.directControl_0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.directControl_0.Location = New System.Drawing.Point(12, 56)
            Me.directControl_0.Name = "directControl_0"
            ' Sized to the form minus fixed margins and anchored on all four sides, so resizing
            ' the form resizes the control and raises its SizeChanged event.
            Me.directControl_0.Size = New Size(Me.Width - 43, (Me.Height - 130))
            Me.directControl_0.TabIndex = 4

            Me.Controls.Add(Me.directControl_0)
            Write("StartDisp_0", Level.Errs)
            '''' Data Disp
            Dat = mDat
            gb = mgb
            ImageFilePath = PPath
            ImageSize = PSize
            AreaPos = APos

            ' Upper bound plus one is each dimension's length; a Dat(49, 29, 9) gives Xmax 50,
            ' Ymax 30, Zmax 10 and Dmax 50.
            Xmax = Dat.GetUpperBound(0) + 1
            Ymax = Dat.GetUpperBound(1) + 1
            Zmax = Dat.GetUpperBound(2) + 1
            Dmax = Math.Max(Xmax, Ymax)
            Dmax = Math.Max(Dmax, Zmax)

            InitDispAreaControls()

            Write("StartDisp_1", Level.Errs)
            SetMdatColor()
            SetMdatSize()
            Write("StartDisp_2", Level.Errs)
            ' Grids with fewer than 100000 cells start as spheres, larger ones as cubes; when
            ' Checked actually changes, cbBox_CheckedChanged sets the same FigType.
            If Dat.Length < 100000 Then
                cbBox.Checked = False
                FigType = Figure.Kind.Sphere
            Else
                cbBox.Checked = True
                FigType = Figure.Kind.Cube
            End If
            '''' Create Figure
            fig = New Figure
            Write("StartDisp_3", Level.Errs)
            ' InitDevice relies on fig, Dat_c and the scroll bar ranges set above; it ends by
            ' setting Initf and drawing the first frame.
            InitDevice()
            Write("StartDisp_4", Level.Errs)
            ' Four ticks per second turn the frame count into the FPS label.
            Timer1.Interval = 250
            Timer1.Enabled = True

        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the grid and forces an instance upload; Xmax, Ymax, Zmax, Dmax and the scroll bar
    ''' ranges keep the values set by StartDisp.
    ''' </summary>
    Public Sub SetData(mDat(,,) As Double)
        Try
            If Not Initf Then Exit Sub

            Dat = mDat
            SetMdatColor()
            SetMdatSize()
            ' True forces the GPU upload even when the visible index range and transparency are
            ' unchanged, since colours or sizes have changed.
            InitInstanceBuffer(True)
            ' Going through the resize path makes RenderScene rebuild views, instances and
            ' projection before drawing.
            If Not needsReSize Then
                needsReSize = True
                RenderScene()
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the data but swaps the colour source; sizes are rebuilt too because SetMdatSize reads
    ''' gb's start and stop values.
    ''' </summary>
    Public Sub SetGb(mgb As GradientBar)
        Try
            If Not Initf Then Exit Sub

            gb = mgb
            SetMdatColor()
            SetMdatSize()
            InitInstanceBuffer(True)
            If Not needsReSize Then
                needsReSize = True
                RenderScene()
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the saved controls and window bounds; field 3, the box setting, is written on close
    ''' but not read here. Any failure, such as a missing file, is swallowed at the first bad field
    ''' and keeps whatever was already applied.
    ''' </summary>
    Private Sub Window_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Write("Form3Ddisp:Load_0", Level.Errs)
            Dim sr() As String = System.IO.File.ReadAllText(fName, System.Text.Encoding.Default).Split(","c)
            nudSize.Value = CDec(sr(0))
            nudRatio.Value = CDec(sr(1))
            cbPhoto.Checked = CBool(sr(2))
            cbFrame.Checked = CBool(sr(4))
            CheckLight.Checked = CBool(sr(5))
            ndYaw.Value = CDec(sr(6))
            ndPitch.Value = CDec(sr(7))
            ndZoom.Value = CDec(sr(8))

            FormInfo.PositionCheck(Me, sr(9), sr(10), sr(11), sr(12))
            ' Fields 9 to 12 are strings converted implicitly to the integer coordinates.
            Me.Location = New Point(sr(9), sr(10))
            Me.Size = New Size(sr(11), sr(12))

            lFps.Visible = False
            Write("Form3Ddisp:Load_1", Level.Errs)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Stops the timer and detaches rendering before the control is disposed, then saves settings
    ''' only when not minimized, so a minimized window's position and size are never stored.
    ''' </summary>
    Private Sub Window_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Timer1.Enabled = False


        directControl_0.Render = Nothing

        ' Unbinds all pipeline state from the device before its host control goes away.
        device.ClearState()
        directControl_0.Dispose()

        If Me.WindowState = FormWindowState.Minimized Then Exit Sub

        '--- Save Setting
        Try
            ' Field order must match the indices read in Window_Load: size, ratio, photo, box,
            ' frame, light, yaw, pitch, zoom, then X, Y, width, height.
            Dim sv As New List(Of String)
            sv.Add(CStr(nudSize.Value))
            sv.Add(CStr(nudRatio.Value))
            sv.Add(CStr(cbPhoto.Checked))
            sv.Add(CStr(cbBox.Checked))
            sv.Add(CStr(cbFrame.Checked))
            sv.Add(CStr(CheckLight.Checked))
            sv.Add(CStr(ndYaw.Value))
            sv.Add(CStr(ndPitch.Value))
            sv.Add(CStr(ndZoom.Value))

            sv.Add(CStr(Me.Location.X))
            sv.Add(CStr(Me.Location.Y))
            sv.Add(CStr(Me.Size.Width))
            sv.Add(CStr(Me.Size.Height))

            ' Written with Encoding.Default, the same encoding Window_Load reads with.
            System.IO.File.WriteAllText(fName, String.Join(",", sv.ToArray), System.Text.Encoding.Default)
        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region "Window/Control Events"
    ''' <summary>
    ''' Every form paint draws a frame, which also carries out any work left pending by an earlier
    ''' early return.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Me.RenderScene()
        MyBase.OnPaint(e)
    End Sub
    ''' <summary>
    ''' Resizing the control requests the swap chain, view and projection rebuild.
    ''' </summary>
    Private Sub directControl_SizeChanged(sender As Object, e As EventArgs) Handles directControl_0.SizeChanged
        If Not needsReSize Then
            needsReSize = True
            Me.RenderScene()
        End If
    End Sub
    Private Sub btnQuit_Click(sender As Object, e As EventArgs) Handles btnQuit.Click
        Me.Close()
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Frames counted since the last tick times ticks per second: with Interval 250, 15 frames
        ' show as 60.
        lFps.Text = " FPS = " & (Fpss * (1000 / Timer1.Interval)).ToString
        Fpss = 0
    End Sub
    ''' <summary>
    ''' The rasterizer state is rebuilt right away; RenderScene also reapplies FillMode_ before each
    ''' data draw.
    ''' </summary>
    Private Sub cbFrame_CheckedChanged(sender As Object, e As EventArgs) Handles cbFrame.CheckedChanged
        If cbFrame.Checked = True Then
            FillMode_ = FillMode.Wireframe
        Else
            FillMode_ = FillMode.Solid
        End If
        SetFillMode(FillMode_)
        If Not needsReSize Then
            needsReSize = True
            Me.RenderScene()
        End If
    End Sub
    ''' <summary>
    ''' Only FigType changes; cubes and spheres share the same vertex and index buffers, so
    ''' RenderScene just draws a different index range.
    ''' </summary>
    Private Sub cbBox_CheckedChanged(sender As Object, e As EventArgs) Handles cbBox.CheckedChanged
        If cbBox.Checked = True Then
            FigType = Figure.Kind.Cube
        Else
            FigType = Figure.Kind.Sphere
        End If
        If Not needsReSize Then
            needsReSize = True
            Me.RenderScene()
        End If
    End Sub
    Private Sub CheckLight_CheckedChanged(sender As Object, e As EventArgs) Handles CheckLight.CheckedChanged
        If Not needsRedrow Then
            needsRedrow = True
            Me.RenderScene()
        End If
    End Sub
    Private Sub cbPhoto_CheckedChanged(sender As Object, e As EventArgs) Handles cbPhoto.CheckedChanged
        If Not needsRedrow Then
            needsRedrow = True
            Me.RenderScene()
        End If
    End Sub
    ''' <summary>
    ''' Needs both flags: the resize path calls InitInstanceBuffer, where SetInstanceDate sees the
    ''' new transparency differ from its stored value and forces the upload. If either flag is
    ''' already set, this event does not render.
    ''' </summary>
    Private Sub nudTrsp_ValueChanged(sender As Object, e As EventArgs) Handles nudTrsp.ValueChanged
        If Not needsRedrow Then
            If Not needsReSize Then
                needsRedrow = True
                needsReSize = True
                Me.RenderScene()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the left button starts a drag; P0 records where it began.
    ''' </summary>
    Private Sub directControl_down(sender As Object, e As MouseEventArgs) Handles directControl_0.MouseDown
        If e.Button <> MouseButtons.Left Then Exit Sub
        P0 = e.Location
    End Sub
    Private Sub directControl_MouseMove(sender As Object, e As MouseEventArgs) Handles directControl_0.MouseMove
        If e.Button <> MouseButtons.Left Then Exit Sub
        ' One degree per three pixels, with the Double result rounded to Integer, so a 7-pixel
        ' move gives 2. Horizontal drag changes ndPitch and vertical drag ndYaw.
        Dim dMove As Integer = (e.Location.X - P0.X) / 3
        Try
            If Abs(dMove) > 0 Then
                Dim ang As Decimal = ndPitch.Value + dMove
                ' These two steps bring the angle into (-180, 180]: 10 becomes 370 then 10, 200
                ' becomes -160, and -170 becomes 190 then -170.
                If ang < 180 Then ang += 360
                If ang > 180 Then ang -= 360
                ' The setter throws if the angle is outside the control's Minimum and Maximum; the
                ' Catch ignores it and P0 is not advanced. A successful set redraws through
                ' ValueChanged.
                ndPitch.Value = ang
                P0.X = e.Location.X
            End If
        Catch ex As Exception

        End Try
        ' Screen Y grows downward, so P0.Y minus the current Y makes an upward drag positive.
        dMove = (P0.Y - e.Location.Y) / 3
        Try
            If Abs(dMove) > 0 Then
                Dim ang As Decimal = ndYaw.Value + dMove
                If ang < 180 Then ang += 360
                If ang > 180 Then ang -= 360
                ndYaw.Value = ang

                P0.Y = e.Location.Y
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Double-clicking the label resets the angle; ValueChanged does the redraw.
    ''' </summary>
    Private Sub ndPitch_DoubleClick(sender As Object, e As EventArgs) Handles lPitch.DoubleClick
        ndPitch.Value = 0
    End Sub
    Private Sub ndPitch_ValueChanged(sender As Object, e As EventArgs) Handles ndPitch.ValueChanged
        If Not needsRedrow Then
            needsRedrow = True
            Me.RenderScene()
        End If
    End Sub
    Private Sub ndYaw_DoubleClick(sender As Object, e As EventArgs) Handles lYaw.DoubleClick
        ndYaw.Value = 0
    End Sub
    Private Sub ndYaw_ValueChanged(sender As Object, e As EventArgs) Handles ndYaw.ValueChanged
        If Not needsRedrow Then
            needsRedrow = True
            Me.RenderScene()
        End If
    End Sub
    ''' <summary>
    ''' Clearing needsRedrow first lets each reset raise its own redraw through its ValueChanged
    ''' handler; the final set and call redraw once more even if no value changed.
    ''' </summary>
    Private Sub directControl_0_DoubleClick(sender As Object, e As EventArgs) Handles directControl_0.MouseDoubleClick
        needsRedrow = False
        ndPitch.Value = 0
        ndYaw.Value = 0
        ndZoom.Value = 1
        needsRedrow = True
        Me.RenderScene()
    End Sub
    ''' <summary>
    ''' Each wheel direction steps ndZoom by its Increment; stepping past Minimum or Maximum throws
    ''' in the setter and is ignored.
    ''' </summary>
    Private Sub directControl_MouseWheel(sender As Object, e As MouseEventArgs) Handles directControl_0.MouseWheel
        Try
            If e.Delta > 0 Then
                ndZoom.Value += ndZoom.Increment
            Else
                ndZoom.Value -= ndZoom.Increment
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ndZoom_DoubleClick(sender As Object, e As EventArgs) Handles lZoom.DoubleClick
        ndZoom.Value = 1
    End Sub
    Private Sub ndZoom_ValueChanged(sender As Object, e As EventArgs) Handles ndZoom.ValueChanged
        If Not needsRedrow Then
            needsRedrow = True
            Me.RenderScene()
        End If
    End Sub

    ''' <summary>
    ''' Guards the nudSize and nudRatio handlers against re-entry while one of them rebuilds sizes
    ''' and instances.
    ''' </summary>
    Private flgInst As Boolean = False
    Private Sub nudSize_ValueChanged(sender As Object, e As EventArgs) Handles nudSize.ValueChanged
        If Dat Is Nothing OrElse flgInst Then Exit Sub
        flgInst = True
        ' Sizes change but colours do not, so only SetMdatSize runs before the forced upload; no
        ' flag is set, so RenderScene keeps the current camera.
        SetMdatSize()
        InitInstanceBuffer(True)
        Me.RenderScene()
        flgInst = False
    End Sub
    Private Sub nudEmphasis_ValueChanged(sender As Object, e As EventArgs) Handles nudRatio.ValueChanged
        If Dat Is Nothing OrElse flgInst Then Exit Sub
        flgInst = True
        SetMdatSize()
        InitInstanceBuffer(True)
        Me.RenderScene()
        flgInst = False
    End Sub

    Private Sub nud_x_s_ValueChanged(sender As Object, e As EventArgs) Handles hs_x_s.Scroll
        If Dat Is Nothing Then Exit Sub
        ' Keeps start at or below end by pushing the end bar; SetInstanceDate turns these values
        ' into grid indices and uploads only when the indices change.
        If hs_x_s.Value > hs_x_e.Value Then hs_x_e.Value = hs_x_s.Value
        If Not needsReSize Then
            needsReSize = True
            Me.RenderScene()
        End If
    End Sub
    Private Sub nud_x_e_ValueChanged(sender As Object, e As EventArgs) Handles hs_x_e.Scroll
        If Dat Is Nothing Then Exit Sub
        If hs_x_e.Value < hs_x_s.Value Then hs_x_s.Value = hs_x_e.Value
        If Not needsReSize Then
            needsReSize = True
            Me.RenderScene()
        End If
    End Sub
    Private Sub nud_y_s_ValueChanged(sender As Object, e As EventArgs) Handles hs_y_s.ValueChanged
        If Dat Is Nothing Then Exit Sub
        If hs_y_s.Value > hs_y_e.Value Then hs_y_e.Value = hs_y_s.Value
        If Not needsReSize Then
            needsReSize = True
            Me.RenderScene()
        End If
    End Sub
    Private Sub nud_y_e_ValueChanged(sender As Object, e As EventArgs) Handles hs_y_e.ValueChanged
        If Dat Is Nothing Then Exit Sub
        If hs_y_e.Value < hs_y_s.Value Then hs_y_s.Value = hs_y_e.Value
        If Not needsReSize Then
            needsReSize = True
            Me.RenderScene()
        End If
    End Sub
    Private Sub nud_z_s_ValueChanged(sender As Object, e As EventArgs) Handles hs_z_s.ValueChanged
        If Dat Is Nothing Then Exit Sub
        If hs_z_s.Value > hs_z_e.Value Then hs_z_e.Value = hs_z_s.Value
        If Not needsReSize Then
            needsReSize = True
            Me.RenderScene()
        End If
    End Sub
    Private Sub nud_z_e_ValueChanged(sender As Object, e As EventArgs) Handles hs_z_e.ValueChanged
        If Dat Is Nothing Then Exit Sub
        If hs_z_e.Value < hs_z_s.Value Then hs_z_s.Value = hs_z_e.Value
        If Not needsReSize Then
            needsReSize = True
            Me.RenderScene()
        End If
    End Sub
    ''' <summary>
    ''' Gives each axis a start and end scroll bar whose value divided by itv, minus one, is a grid
    ''' index. Xmax 50 gives itv 4, Minimum 4 and Maximum 203; a user can scroll up to Maximum -
    ''' LargeChange + 1 = 200, index 49, and the end bar starts at 203, also index 49. Axes longer
    ''' than 200 get itv 1 and values 1 to Xmax.
    ''' </summary>
    Private Sub InitDispAreaControls()
        '---hs_x_s,hs_x_e
        Dim itv As Integer = Math.Max(1, Int(200 / Xmax))
        hs_x_s.Maximum = Xmax * itv + itv - 1
        hs_x_s.LargeChange = itv
        hs_x_s.SmallChange = itv
        hs_x_s.Minimum = itv
        hs_x_s.Value = itv
        hs_x_e.Maximum = hs_x_s.Maximum
        hs_x_e.LargeChange = itv
        hs_x_e.SmallChange = itv
        hs_x_e.Minimum = itv
        hs_x_e.Value = hs_x_e.Maximum
        '---hs_y_s,hs_y_e
        itv = Math.Max(1, Int(200 / Ymax))
        hs_y_s.Maximum = Ymax * itv + itv - 1
        hs_y_s.LargeChange = itv
        hs_y_s.SmallChange = itv
        hs_y_s.Minimum = itv
        hs_y_s.Value = itv
        hs_y_e.Maximum = hs_y_s.Maximum
        hs_y_e.LargeChange = itv
        hs_y_e.SmallChange = itv
        hs_y_e.Minimum = itv
        hs_y_e.Value = hs_y_e.Maximum
        '---hs_z_s,hs_z_e
        itv = Math.Max(1, Int(200 / Zmax))
        hs_z_s.Maximum = Zmax * itv + itv - 1
        hs_z_s.LargeChange = itv
        hs_z_s.SmallChange = itv
        hs_z_s.Minimum = itv
        hs_z_s.Value = itv
        hs_z_e.Maximum = hs_z_s.Maximum
        hs_z_e.LargeChange = itv
        hs_z_e.SmallChange = itv
        hs_z_e.Minimum = itv
        hs_z_e.Value = hs_z_e.Maximum
    End Sub
#End Region

#Region "SetVariables"

    ''' Methods
    Protected Sub InitDevice()
        ' Builds everything once, in dependency order: device and swap chain on the control's
        ' handle, rasterizer state, render target and depth views, effect and variables, input
        ' layout, then vertex, index and instance buffers, projection and texture. Initf is set
        ' only after all of this, just before the first render; on failure the exception is logged
        ' and the debugger is asked to break.
        Try
            device = D3DDevice.CreateDeviceAndSwapChain(directControl_0.Handle)
            swapChain = device.SwapChain
            SetFillMode(FillMode.Solid)

            SetViews()

            ' The relative file name is resolved against the current directory.
            Using fx0 As FileStream = File.OpenRead("3D_Effect.fxo")
                effect = device.CreateEffectFromCompiledBinary(New BinaryReader(fx0))
            End Using

            ' Pass 0 of the Render technique draws the data figures and pass 1 the image board;
            ' InitVertexLayout validates against pass 0's input signature.
            technique = effect.GetTechniqueByName("Render")

            worldVariable = effect.GetVariableByName("World").AsMatrix
            viewVariable = effect.GetVariableByName("View").AsMatrix
            projectionVariable = effect.GetVariableByName("Projection").AsMatrix
            lightVariable = effect.GetVariableByName("Light").AsVector
            sRatioVariable = effect.GetVariableByName("sRatio").AsVector
            TextureSizeVariable = effect.GetVariableByName("TextureSize").AsVector
            TexturePosVariable = effect.GetVariableByName("TexturePos").AsVector
            ' The layout needs technique, and the buffers need device and fig; InitInstanceBuffer
            ' without True uploads only if SetInstanceDate reports a change against its stored
            ' range and transparency.
            InitVertexLayout()
            InitVertexBuffer()
            InitIndexBuffer()
            InitInstanceBuffer()
            device.IA.PrimitiveTopology = PrimitiveTopology.TriangleList

            InitMatrices()

            ' A missing or unreadable image is logged and leaves textureRV as Nothing; the rest of
            ' the device setup continues.
            Try
                textureRV = LoadTexture(device, ImageFilePath)
            Catch ex As Exception
                LogError(ex)
            End Try
            textureVariable = effect.GetVariableByName("ctexture").AsShaderResource
            textureVariable.Resource = textureRV
            Dim w, h, xp, yp, zp As Single
            w = ImageSize.Width
            h = ImageSize.Height
            ' Normalises the board so its longer side is 1: an 800 x 600 image gives w 1 and h
            ' 0.75, a 600 x 800 one gives w 0.75 and h 1.
            If ImageSize.Width >= ImageSize.Height Then
                w = 1
                h = ImageSize.Height / ImageSize.Width
            Else
                w = ImageSize.Width / ImageSize.Height
                h = 1
            End If
            TextureSize = New Vector4F(w, h, 1, 1)
            TextureSizeVariable.FloatVector = TextureSize
            xp = 0
            yp = 0
            ' The board is centred in x and y at the depth given by AreaPos(3).
            zp = Me.AreaPos(3)
            TexturePos = New Vector4F(xp, yp, zp, 1)
            TexturePosVariable.FloatVector = TexturePos

            ' If this changes the box, its handler's RenderScene returns early because Initf is
            ' still False; the flags set next make the first real render do both the resize and
            ' the redraw work.
            CheckLight.Checked = True
            needsReSize = True
            needsRedrow = True
            Initf = True
            RenderScene()

        Catch ex As Exception
            LogError(ex)
            Debugger.Break()
        End Try
    End Sub
    ''' <summary>
    ''' Creates and binds a new rasterizer state on each call: back faces culled, clockwise
    ''' triangles treated as front, depth clipping on, multisampling and line antialiasing
    ''' requested. RenderScene calls it once per frame, twice when the photo board is shown.
    ''' </summary>
    Public Sub SetFillMode(mode As FillMode)
        Dim rs As RasterizerDescription
        rs = New RasterizerDescription()

        rs.FillMode = mode
        rs.CullMode = CullMode.Back
        rs.FrontCounterclockwise = False
        rs.DepthBias = 0
        rs.DepthBiasClamp = 0.0F
        rs.SlopeScaledDepthBias = 0.0F
        rs.DepthClipEnable = True
        rs.ScissorEnable = False
        rs.MultisampleEnable = True
        rs.AntiAliasedLineEnable = True

        Try
            rs.FillMode = mode

            RasterizerState = device.CreateRasterizerState(rs)
            Me.device.RS.State = RasterizerState

        Catch ex As Exception
            LogError(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Binds a render target view of back buffer 0 with a matching 32-bit float depth buffer and a
    ''' viewport over the whole client area. It runs at start-up and after each ResizeBuffers, so
    ''' the depth buffer is recreated at the new client size, disposing the previous depth texture
    ''' and view first. Errors are logged and rethrown.
    ''' </summary>
    Private Sub SetViews()
        Try

            ' renderTargetView
            Using backBuffer As Texture2D = swapChain.GetBuffer(Of Texture2D)(0)
                renderTargetView = device.CreateRenderTargetView(backBuffer)
            End Using
            Dim t2d As New Texture2DDescription()
            t2d.Width = directControl_0.ClientSize.Width
            t2d.Height = directControl_0.ClientSize.Height
            t2d.MipLevels = 1
            t2d.ArraySize = 1
            t2d.Format = DirectX.Graphics.Format.D32_Float     '64bit = D32_Float_S8X24_UInt
            t2d.SampleDescription = New DirectX.Graphics.SampleDescription() With {.Count = 1, .Quality = 0}
            t2d.BindingOptions = BindingOptions.DepthStencil
            If depthStencilView IsNot Nothing Then depthStencilView.Dispose()
            If depthStencil IsNot Nothing Then depthStencil.Dispose()
            depthStencil = device.CreateTexture2D(t2d)
            ' depthStencilView
            Dim sdvd As New DepthStencilViewDescription()
            sdvd.Format = t2d.Format
            sdvd.ViewDimension = DepthStencilViewDimension.Texture2D
            depthStencilView = device.CreateDepthStencilView(depthStencil, sdvd)
            ' OutputMergerStage
            device.OM.RenderTargets = New OutputMergerRenderTargets(
                        New RenderTargetView() {renderTargetView}, depthStencilView)

            ' RasterizerStage
            Dim vp As New Viewport()
            vp.Width = directControl_0.ClientSize.Width
            vp.Height = directControl_0.ClientSize.Height
            vp.MinDepth = 0.0F
            vp.MaxDepth = 1.0F
            vp.TopLeftX = 0
            vp.TopLeftY = 0
            device.RS.Viewports = New Viewport() {vp}


        Catch ex As Exception
            LogError(ex)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Binds only the back-buffer render target, with no depth view, and a viewport over the client
    ''' area.
    ''' </summary>
    Private Sub SetViewsxx()
        Try
            ' OutputMergerStage
            Using backBuffer As Texture2D = swapChain.GetBuffer(Of Texture2D)(0)
                renderTargetView = device.CreateRenderTargetView(backBuffer)
            End Using
            device.OM.RenderTargets = New OutputMergerRenderTargets(New RenderTargetView() {renderTargetView})

            ' RasterizerStage
            Dim vp As New Viewport()
            vp.Width = CType(Me.directControl_0.ClientSize.Width, UInt32)
            vp.Height = CType(Me.directControl_0.ClientSize.Height, UInt32)
            vp.MinDepth = 0.0F
            vp.MaxDepth = 1.0F
            vp.TopLeftX = 0
            vp.TopLeftY = 0
            Me.device.RS.Viewports = New Viewport() {vp}
        Catch ex As Exception
            LogError(ex)
            Throw
        End Try
    End Sub
#End Region

#Region "SetVertexSpec/xxxBuffer"
    ''' <summary>
    ''' Two input slots must match the structures uploaded elsewhere: slot 0 holds per-vertex
    ''' POSITION and NORMAL as float4s at offsets 0 and 16, and slot 1 holds per-instance POSITION1
    ''' and COLOR at 0 and 16, advancing once per instance. SetInstanceDate fills POSITION1 as x, y,
    ''' z and size and COLOR as r, g, b and transparency.
    ''' </summary>
    Private Sub InitVertexLayout()

        Try
            ' Create the input layout.
            Dim vertexDesc As InputElementDescription() = New InputElementDescription() {
                 New InputElementDescription() With {
                            .SemanticName = "POSITION",
                            .SemanticIndex = 0,
                            .Format = DirectX.Graphics.Format.R32G32B32A32_Float,
                               .InputSlot = 0, .AlignedByteOffset = 0,
                               .InputSlotClass = InputClassification.PerVertexData,
                               .InstanceDataStepRate = 0},
                 New InputElementDescription() With {
                            .SemanticName = "NORMAL",
                            .SemanticIndex = 0,
                            .Format = DirectX.Graphics.Format.R32G32B32A32_Float,
                               .InputSlot = 0, .AlignedByteOffset = 16,
                               .InputSlotClass = InputClassification.PerVertexData,
                               .InstanceDataStepRate = 0},
                 New InputElementDescription() With {
                            .SemanticName = "POSITION",
                            .SemanticIndex = 1,
                            .Format = DirectX.Graphics.Format.R32G32B32A32_Float,
                               .InputSlot = 1, .AlignedByteOffset = 0,
                               .InputSlotClass = InputClassification.PerInstanceData,
                               .InstanceDataStepRate = 1},
                 New InputElementDescription() With {
                            .SemanticName = "COLOR",
                            .SemanticIndex = 0,
                            .Format = DirectX.Graphics.Format.R32G32B32A32_Float,
                               .InputSlot = 1, .AlignedByteOffset = 16,
                               .InputSlotClass = InputClassification.PerInstanceData,
                               .InstanceDataStepRate = 1}
                 }
            Dim passDesc As PassDescription = technique.GetPassByIndex(0).Description
            vertexLayout = device.CreateInputLayout(vertexDesc, passDesc.InputAssemblerInputSignature,
                                                        passDesc.InputAssemblerInputSignatureSize)
            device.IA.InputLayout = vertexLayout
        Catch ex As Exception
            LogError(ex)
            Throw
        End Try
    End Sub
    Private Sub InitVertexBuffer()
        Try
            ' Create vertex buffer
            Dim ptrVertices As IntPtr
            ' The vertex structure is marshalled into unmanaged memory so its bytes can be passed
            ' to CreateBuffer as initial data; the memory is freed once the buffer exists.
            ptrVertices = Runtime.InteropServices.Marshal.AllocCoTaskMem(
                    Runtime.InteropServices.Marshal.SizeOf(Of Figure.FigureVertices)(fig.Vertices))
            Runtime.InteropServices.Marshal.StructureToPtr(Of Figure.FigureVertices)(fig.Vertices, ptrVertices, True)

            Dim vbd As New BufferDescription()
            vbd.Usage = Usage.Default
            vbd.ByteWidth = Runtime.InteropServices.Marshal.SizeOf(Of Figure.FigureVertices)(fig.Vertices)
            vbd.BindingOptions = BindingOptions.VertexBuffer
            vbd.CpuAccessOptions = CpuAccessOptions.None
            vbd.MiscellaneousResourceOptions = MiscellaneousResourceOptions.None
            Dim InitData As New SubresourceData()
            InitData.SystemMemory = CType(ptrVertices, IntPtr)
            vertexBuffer = device.CreateBuffer(vbd, {InitData})

            ' Set vertex buffer
            Dim stride As UInt32 = CType(Runtime.InteropServices.Marshal.SizeOf(GetType(SimpleVertex)), UInt32)
            Dim offset As UInt32 = 0
            Dim startSlot As UInt32 = 0
            device.IA.SetVertexBuffers(startSlot, {vertexBuffer}, {stride}, {offset})
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptrVertices)
        Catch ex As Exception
            LogError(ex)
            Throw
        End Try
    End Sub
    Private Sub InitIndexBuffer()
        Try
            ' Create index buffer
            Dim ptrIndices As IntPtr
            ptrIndices = Runtime.InteropServices.Marshal.AllocCoTaskMem(
                                Runtime.InteropServices.Marshal.SizeOf(Of Figure.FigureIndices)(fig.Indices))
            Runtime.InteropServices.Marshal.StructureToPtr(Of Figure.FigureIndices)(fig.Indices, ptrIndices, True)

            Dim ibd As New BufferDescription()
            ibd.Usage = Usage.Default
            ibd.ByteWidth = Runtime.InteropServices.Marshal.SizeOf(Of Figure.FigureIndices)(fig.Indices)
            ibd.BindingOptions = BindingOptions.IndexBuffer
            ibd.CpuAccessOptions = CpuAccessOptions.None
            ibd.MiscellaneousResourceOptions = MiscellaneousResourceOptions.None
            Dim iInitData As New SubresourceData()
            iInitData.SystemMemory = ptrIndices
            indexBuffer = device.CreateBuffer(ibd, {iInitData})

            ' Set index buffer
            device.IA.IndexBuffer = New IndexBuffer(indexBuffer, DirectX.Graphics.Format.R32_UInt, 0)
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptrIndices)
        Catch ex As Exception
            LogError(ex)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes fig.Instance through SetInstanceDate, then, only when that reports a change or
    ''' ChangeFlg forces one, uploads the whole fig.Instance structure into a new buffer on slot 1.
    ''' The buffer always holds the full array; RenderScene draws only fig.InstanceCount entries.
    ''' Does nothing until Dat_c exists and is non-empty.
    ''' </summary>
    Private Sub InitInstanceBuffer(Optional ChangeFlg As Boolean = False)
        If Dat_c Is Nothing Then Exit Sub
        If Dat_c.Length = 0 Then Exit Sub

        Try

            ' Create Array(simpleInstance)
            Dim Change As Boolean
            Change = ChangeFlg
            ' Change is passed ByRef, so SetInstanceDate can turn it on when the range or
            ' transparency moved.
            SetInstanceDate(Change)

            If Not Change Then Exit Sub

            Dim ptrInstances As IntPtr
            ptrInstances = Runtime.InteropServices.Marshal.AllocCoTaskMem(
                                Runtime.InteropServices.Marshal.SizeOf(Of Figure.FigureInstance)(fig.Instance))
            Runtime.InteropServices.Marshal.StructureToPtr(Of Figure.FigureInstance)(fig.Instance, ptrInstances, True)
            Dim ibd As New BufferDescription()
            ibd.Usage = Usage.Default
            ibd.ByteWidth = Runtime.InteropServices.Marshal.SizeOf(Of Figure.FigureInstance)(fig.Instance)
            ibd.BindingOptions = BindingOptions.VertexBuffer
            ibd.CpuAccessOptions = CpuAccessOptions.None
            ibd.MiscellaneousResourceOptions = MiscellaneousResourceOptions.None
            Dim iInitData As New SubresourceData()
            iInitData.SystemMemory = ptrInstances
            ' The previous buffer is released before its replacement is created, so repeated
            ' rebuilds do not pile up buffers.
            If instanceBuffer IsNot Nothing Then instanceBuffer.Dispose()
            instanceBuffer = device.CreateBuffer(ibd, {iInitData})

            ' Set instance buffer
            Dim stride As UInt32 = CType(Runtime.InteropServices.Marshal.SizeOf(GetType(SimpleInstance)), UInt32)
            Dim offset As UInt32 = 0
            Dim startSlot As UInt32 = 1
            device.IA.SetVertexBuffers(startSlot, {instanceBuffer}, {stride}, {offset})
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptrInstances)
        Catch ex As Exception
            LogError(ex)
            Throw
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Sets an identity world matrix and an orthographic projection 2 units wide whose height
    ''' follows the control's aspect ratio: an 800 x 600 client gives h 1.5. Near 38 and far 42
    ''' bracket the camera distance of 40 used in RenderScene, so only a slab 2 units either side of
    ''' the origin along the view direction is visible. Returns early until the effect variables
    ''' exist.
    ''' </summary>
    Private Sub InitMatrices()
        If viewVariable Is Nothing OrElse projectionVariable Is Nothing Then Exit Sub

        Try
            ' Initialize the world matrix
            worldMatrix = Matrix4x4F.Identity
            worldVariable.Matrix = worldMatrix

            ' Initialize the projection matrix
            Dim Theta As Double = PI / 12.0
            Dim ClientWidth As Integer = directControl_0.ClientSize.Width
            Dim ClientHeight As Integer = directControl_0.ClientSize.Height
            Dim w As Single
            Dim h As Single

            Dim zn As Single = 38, zf As Single = 42
            w = 2
            h = w * ClientHeight / ClientWidth
            projectionMatrix = MatrixOrthoLH(w, h, zn, zf)

            Me.projectionVariable.Matrix = projectionMatrix
        Catch ex As Exception
            LogError(ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Draws one frame in four steps: pending resize work, pending camera and light work, clearing
    ''' colour and depth, then drawing and presenting. Does nothing while minimized or before Initf.
    ''' Errors in the first three steps are logged and drawing continues; an error while drawing is
    ''' logged and rethrown to the caller.
    ''' </summary>
    Protected Sub RenderScene()
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        If Not Initf Then Exit Sub

        ''' Form size changed ?
        Try
            If needsReSize Then
                needsReSize = False
                ' The old render target view has to be released before ResizeBuffers, because the
                ' swap chain cannot resize while views of its buffers are held.
                If renderTargetView IsNot Nothing Then
                    renderTargetView.Dispose()
                End If

                ' Create a render target view
                Dim desc As DirectX.Graphics.SwapChainDescription = swapChain.Description
                ' Buffer count, format and options are kept; only width and height follow the
                ' client area.
                swapChain.ResizeBuffers(desc.BufferCount, CType(directControl_0.ClientSize.Width, UInt32),
                                                          CType(directControl_0.ClientSize.Height, UInt32),
                                                          desc.BufferDescription.Format, desc.Options)

                SetViews()
                ' Without True, the upload happens only if the visible range or transparency
                ' changed since the last call.
                InitInstanceBuffer()        ' For Rotate Neddel Color
                InitMatrices()
            End If
        Catch ex As Exception
            LogError(ex)
        End Try

        ''' some control changed ?
        Try
            If needsRedrow Then
                needsRedrow = False

                ' Set Zoom
                dZ = CType(ndZoom.Value, Single)
                ' The zoom factor reaches the effect as the w component of sRatio, with x, y and z
                ' set to 0.
                Dim sRatio As New Vector4F(0, 0, 0, dZ)
                sRatioVariable.FloatVector = sRatio

                ' Set Posion
                Const Dr As Integer = -40
                ' The eye starts 40 units out on -z and is rotated about the origin; with pitch
                ' and yaw both 0 it stays at (0, 0, -40) looking at the origin with +y up.
                Dim CamPos As New Point3D(0, 0, Dr)
                Dim rotx, roty As AxisAngleRotation3D
                ' A value above 180 is reduced by 361 and one below -180 raised by 361, so 190
                ' becomes -171. Each assignment raises ValueChanged, which, because needsRedrow
                ' was cleared above, calls RenderScene again from inside this call.
                If ndPitch.Value > 180 Then ndPitch.Value -= 361
                If ndPitch.Value < -180 Then ndPitch.Value += 361
                If ndYaw.Value > 180 Then ndYaw.Value -= 361
                If ndYaw.Value < -180 Then ndYaw.Value += 361
                dX = CType(ndPitch.Value, Single)
                dY = CType(ndYaw.Value, Single)
                ' The ndYaw value tilts around the x axis with its sign inverted and the ndPitch
                ' value turns around the y axis; the group applies the x rotation first, then the
                ' y rotation.
                rotx = New AxisAngleRotation3D(New Vector3D(1, 0, 0), -dY)
                roty = New AxisAngleRotation3D(New Vector3D(0, 1, 0), dX)
                Dim rot3dg As Transform3DGroup = New Transform3DGroup()
                rot3dg.Children.Add(New RotateTransform3D(rotx))
                rot3dg.Children.Add(New RotateTransform3D(roty))
                Dim rotMatrix As New MatrixTransform3D(rot3dg.Value)
                CamPos = rotMatrix.Transform(CamPos)
                Dim eyePos As Vector3F = New Vector3F(CamPos.X, CamPos.Y, CamPos.Z)
                Dim atPos As Vector3F = New Vector3F(0, 0, 0)
                Dim upDir As Vector3F = New Vector3F(0, 1, 0)

                ' Looks from the rotated eye at the origin; MatrixLookAtLH covers an eye straight
                ' above or below, where up is parallel to the view direction.
                viewMatrix = MatrixLookAtLH(eyePos, atPos, upDir)
                viewVariable.Matrix = viewMatrix

                ' Set light
                Dim light As Vector4F
                ' When the light is off a zero vector is sent; an error while setting it is
                ' ignored.
                If CheckLight.Checked Then
                    light = New Vector4F(-0.5, 0.5, -1.0, 1)        ' direction
                Else
                    light = New Vector4F(0, 0, 0, 0)
                End If
                Try
                    lightVariable.FloatVector = light
                Catch ex As Exception

                End Try

            End If
        Catch ex As Exception
            LogError(ex)
        End Try

        '' Redraw scene
        Try
            ' Colour and depth are cleared every frame, depth to 1.0, the far end of the
            ' viewport's 0 to 1 range.
            device.ClearRenderTargetView(renderTargetView, clearColor)
            device.ClearDepthStencilView(depthStencilView, ClearOptions.Depth, CType(1.0F, Single), CType(0, Byte))

            Dim techniqueDesc As EffectTechniqueDescription = technique.Description
        Catch ex As Exception
            LogError(ex)
        End Try

        Try
            Dim p As UInt32 = 0

            p = 0
            technique.GetPassByIndex(p).Apply()
            ' fig holds cube, sphere and board geometry in one vertex and index buffer; the start
            ' and count chosen here select which shape is instanced.
            Dim VertexCubeStart As Integer = fig.VertCubeStart    '--- ArrayStartPos(numeric)
            Dim IndexCubeStart As UInt32 = fig.IndexCubeStart     '--- Cube pos in IndexDataArray
            Dim IndexCubeCount As UInt32 = fig.IndexCubeCount     '--- Cube Count in IndexDataArray
            If FigType = Figure.Kind.Sphere Then
                VertexCubeStart = fig.VertSphereStart
                IndexCubeStart = fig.IndexSphereStart
                IndexCubeCount = fig.IndexSphereCount
            End If
            Dim startIndexLocation As UInt32 = 0
            Dim instanceCount As UInt32 = fig.InstanceCount
            ' Reapplied each frame because the board pass below forces Solid.
            SetFillMode(FillMode_)
            ' Draws IndexCubeCount indices per instance, starting at IndexCubeStart, with
            ' VertexCubeStart added to each index and instances counted from 0. With InstanceCount
            ' 0, as set when over a million cells are selected, nothing is drawn.
            device.DrawIndexedInstanced(IndexCubeCount, instanceCount, IndexCubeStart, VertexCubeStart, startIndexLocation)

            ' Pass 1 draws the image board once, not instanced, always solid.
            If cbPhoto.Checked Then
                SetFillMode(FillMode.Solid)
                p = 1
                technique.GetPassByIndex(p).Apply()
                device.DrawIndexed(fig.IndexBoardCount, fig.IndexBoardStart, fig.VertBoardStart)
            End If
            ' display
            swapChain.Present(0, DirectX.Graphics.PresentOptions.None)

        Catch ex As Exception
            LogError(ex)
            Throw
        End Try

        Fpss += 1
    End Sub

    ''' <summary>
    ''' Copies a WPF Matrix3D element by element into single precision; WPF stores the first three
    ''' entries of the fourth row as OffsetX, OffsetY and OffsetZ.
    ''' </summary>
    Public Function ToMatrix4x4F(source As Matrix3D) As Matrix4x4F
        Return New Matrix4x4F(CType(source.M11, Single), CType(source.M12, Single), CType(source.M13, Single), CType(source.M14, Single),
                              CType(source.M21, Single), CType(source.M22, Single), CType(source.M23, Single), CType(source.M24, Single),
                              CType(source.M31, Single), CType(source.M32, Single), CType(source.M33, Single), CType(source.M34, Single),
                              CType(source.OffsetX, Single), CType(source.OffsetY, Single), CType(source.OffsetZ, Single), CType(source.M44, Single))
    End Function

    ' Matrix
    Public Shared Function MatrixLookAtLH(eye As Vector3F, at As Vector3F, up As Vector3F) As Matrix4x4F
        ' Left-handed view: r2 is forward, r0 right and r1 the true up, and the last row moves the
        ' eye to the origin. When the view direction is parallel to up, r0 is built from a
        ' permutation of up instead.
        Dim r2 As Vector3F = at - eye
        r2.NormalizeInPlace()
        Dim r0 As Vector3F = Vector3F.Cross(up, r2)
        If Vector3F.Dot(r0, r0) = 0 Then r0 = Vector3F.Cross(New Vector3F(up.Z, up.X, up.Y), r2)
        Dim r1 As Vector3F = Vector3F.Cross(r2, r0)
        r0.NormalizeInPlace()
        r1.NormalizeInPlace()
        Return New Matrix4x4F(r0.X, r1.X, r2.X, 0, r0.Y, r1.Y, r2.Y, 0, r0.Z, r1.Z, r2.Z, 0, -Vector3F.Dot(r0, eye), -Vector3F.Dot(r1, eye), -Vector3F.Dot(r2, eye), 1)
    End Function
    ''' <summary>
    ''' Left-handed perspective projection: x and y are scaled by the cotangent of half the vertical
    ''' field of view, x also divided by aspect; z maps zn to 0 and zf to 1 after division by w, and
    ''' M34 = 1 copies view z into w.
    ''' </summary>
    Public Shared Function MatrixPerspectiveFovLH(fovy As Single, aspect As Single, zn As Single, zf As Single) As Matrix4x4F
        Dim m As New Matrix4x4F()
        m.M11 = 1 / (aspect * CType(Math.Tan(fovy / 2), Single))
        m.M22 = 1 / CType(Math.Tan(fovy / CType(2, Single)), Single)
        m.M33 = zf / (zf - zn)
        m.M34 = 1
        m.M43 = zf * zn / (zn - zf)
        m.M44 = 0
        Return m
    End Function
    ''' <summary>
    ''' Orthographic projection centred on the view axis: x from -w/2..w/2 and y from -h/2..h/2 map
    ''' to -1..1, and z maps linearly from zn to 0 and zf to 1. With zn 38 and zf 42, M33 is 0.25
    ''' and M43 is -9.5, so z 40 maps to 0.5.
    ''' </summary>
    Public Shared Function MatrixOrthoLH(w As Single, h As Single, zn As Single, zf As Single) As Matrix4x4F
        Dim m As Matrix4x4F = Matrix4x4F.Identity
        m.M11 = 2 / w
        m.M22 = 2 / h
        m.M33 = 1.0F / (zf - zn)
        m.M34 = 0.0F
        m.M43 = zn / (zn - zf)
        m.M44 = 1.0F
        Return m
    End Function
    ''' <summary>
    ''' Scales x and y as the perspective version does but leaves z and w unchanged, so no
    ''' perspective division takes place.
    ''' </summary>
    Public Shared Function MatrixFovLH(fovy As Single, aspect As Single, zn As Single, zf As Single) As Matrix4x4F
        Dim m As New Matrix4x4F()
        m.M11 = 1 / (aspect * CType(Math.Tan(fovy / 2), Single))
        m.M22 = 1 / CType(Math.Tan(fovy / CType(2, Single)), Single)
        m.M33 = CType(1, Single)
        m.M34 = CType(0, Single)
        m.M43 = CType(0, Single)
        m.M44 = CType(1, Single)
        Return m
    End Function

    ''' <summary>
    ''' Decodes the first frame of an image stream, converts it to 32-bit premultiplied RGBA and
    ''' writes it into a dynamic R8G8B8A8 texture with one mip level, returning a shader resource
    ''' view. The pixel bytes go into the mapped texture as one block.
    ''' </summary>
    Public Shared Function LoadTexture(device As D3DDevice, stream As IO.Stream) As ShaderResourceView
        Dim factory As ImagingFactory = ImagingFactory.Create()
        Dim decoder As BitmapDecoder = factory.CreateDecoderFromStream(stream, DecodeMetadataCacheOption.OnDemand)
        If decoder.FrameCount = 0 Then
            Throw New ArgumentException("Image file successfully loaded, but it has no image frames.")
        End If

        Dim imgSource As BitmapSource = decoder.GetFrame(0).ToBitmapSource()
        ' Create texture
        Dim td As New Texture2DDescription()
        td.Width = imgSource.Size.Width
        td.Height = imgSource.Size.Height
        td.MipLevels = 1
        td.ArraySize = 1
        td.Format = DirectX.Graphics.Format.R8G8B8A8_UNorm
        td.SampleDescription = New DirectX.Graphics.SampleDescription() With {.Count = 1, .Quality = 0}
        td.Usage = Usage.Dynamic
        td.BindingOptions = BindingOptions.ShaderResource
        td.CpuAccessOptions = CpuAccessOptions.Write
        td.MiscellaneousResourceOptions = MiscellaneousResourceOptions.None
        Dim tex As Texture2D = device.CreateTexture2D(td)

        ' Convert image format
        Dim converter As FormatConverter = factory.CreateFormatConverter()
        converter.Initialize(imgSource,
                             PixelFormats.Prgba32Bpp, BitmapDitherType.None, BitmapPaletteType.Custom)
        Dim bits As Byte() = converter.CopyPixels()

        ' Write texture
        Dim mappedTex2D As MappedTexture2D = tex.Map(0, Map.WriteDiscard, MapOptions.None)
        Runtime.InteropServices.Marshal.Copy(bits, 0, mappedTex2D.Data, bits.Length)
        tex.Unmap(0)

        ' Create the shader-resource view
        Dim srvDesc As New ShaderResourceViewDescription()
        srvDesc.Format = td.Format
        srvDesc.ViewDimension = ShaderResourceViewDimension.Texture2D
        srvDesc.Texture2D = New Texture2DShaderResourceView() With {
            .MipLevels = td.MipLevels,
            .MostDetailedMip = 0}

        Dim textureRV As ShaderResourceView = device.CreateShaderResourceView(tex, srvDesc)
        Return textureRV
    End Function
    ''' <summary>
    ''' Same conversion as the stream overload but from a file; the imaging objects are disposed as
    ''' soon as the pixels are copied out, and the texture once its view exists.
    ''' </summary>
    Public Shared Function LoadTexture(device As D3DDevice, FilePath As String) As ShaderResourceView
        Dim factory As ImagingFactory = ImagingFactory.Create()
        Dim decoder As BitmapDecoder = factory.CreateDecoderFromFileName(FilePath,
                                            DesiredAccess.Read, DecodeMetadataCacheOption.OnDemand)
        If decoder.FrameCount = 0 Then
            Throw New ArgumentException("Image file successfully loaded, but it has no image frames.")
        End If

        Dim frame = decoder.GetFrame(0)
        Dim imgSource As BitmapSource = frame.ToBitmapSource()
        ' Create texture
        Dim td As New Texture2DDescription()
        td.Width = imgSource.Size.Width
        td.Height = imgSource.Size.Height
        td.MipLevels = 1
        td.ArraySize = 1
        td.Format = DirectX.Graphics.Format.R8G8B8A8_UNorm
        td.SampleDescription = New DirectX.Graphics.SampleDescription() With {.Count = 1, .Quality = 0}
        td.Usage = Usage.Dynamic
        td.BindingOptions = BindingOptions.ShaderResource
        td.CpuAccessOptions = CpuAccessOptions.Write
        td.MiscellaneousResourceOptions = MiscellaneousResourceOptions.None
        Dim tex As Texture2D = device.CreateTexture2D(td)

        ' Convert image format
        Dim converter As FormatConverter = factory.CreateFormatConverter()
        converter.Initialize(imgSource,
                             PixelFormats.Prgba32Bpp, BitmapDitherType.None, BitmapPaletteType.Custom)
        Dim bits As Byte() = converter.CopyPixels()
        converter.Dispose()
        imgSource.Dispose()
        frame.Dispose()
        decoder.Dispose()
        factory.Dispose()

        ' Write texture
        Dim mappedTex2D As MappedTexture2D = tex.Map(0, Map.WriteDiscard, MapOptions.None)
        ' Copies one row at a time because the mapped row pitch can be wider than width x 4 bytes;
        ' a 300-pixel-wide image has 1200-byte rows placed RowPitch bytes apart.
        Dim rowBytes As Integer = CInt(td.Width) * 4
        For row As Integer = 0 To CInt(td.Height) - 1
            Runtime.InteropServices.Marshal.Copy(bits, row * rowBytes,
                        IntPtr.Add(mappedTex2D.Data, row * CInt(mappedTex2D.RowPitch)), rowBytes)
        Next
        tex.Unmap(0)

        ' Create the shader-resource view
        Dim srvDesc As New ShaderResourceViewDescription()
        srvDesc.Format = td.Format
        srvDesc.ViewDimension = ShaderResourceViewDimension.Texture2D
        srvDesc.Texture2D = New Texture2DShaderResourceView() With {
            .MipLevels = td.MipLevels,
            .MostDetailedMip = 0}

        Dim textureRV As ShaderResourceView = device.CreateShaderResourceView(tex, srvDesc)
        tex.Dispose()
        Return textureRV
    End Function

#Region "Data SetColor for gradationbar"
    ''' <summary>
    ''' Allocates Dat_c in Dat's shape and calls gb.GetColor for each cell above cNoData; other
    ''' cells keep the default Color value. Must run before InitInstanceBuffer, which exits while
    ''' Dat_c is Nothing or empty.
    ''' </summary>
    Private Sub SetMdatColor()
        If Dat Is Nothing Then Exit Sub
        If Dat.Length = 0 Then Exit Sub

        ReDim Dat_c(Dat.GetUpperBound(0), Dat.GetUpperBound(1), Dat.GetUpperBound(2))

        For i = 0 To Dat.GetUpperBound(0)
            For j = 0 To Dat.GetUpperBound(1)
                For k = 0 To Dat.GetUpperBound(2)
                    If Dat(i, j, k) > cNoData Then
                        Dat_c(i, j, k) = gb.GetColor(Dat(i, j, k))
                    End If
                Next
            Next
        Next
    End Sub
#End Region

#Region "Data SetSize"
    ''' <summary>
    ''' Base size Msz is nudSize / 7 divided by Dmax, so nudSize 7 with Dmax 50 gives 0.02. nudRatio
    ''' sets the exponent Mmph = 0.6 * (ratio - 1): ratio 1 gives every valid cell Msz; otherwise
    ''' the cell's fraction of the start-to-stop range, raised to Mmph, scales Msz. Ratio 3 gives
    ''' Mmph 1.2, so a cell halfway up the range gets 0.02 * 0.5^1.2, about 0.0087.
    ''' </summary>
    Private Sub SetMdatSize()
        If Dat Is Nothing Then Exit Sub
        If Dat.Length = 0 Then Exit Sub

        Dim Msz As Single = CType((nudSize.Value / 7), Double) * (1 / Dmax)     ' 7 is standard size
        ' CInt rounds the control value before the exponent is formed.
        Dim Mmph As Double = (CInt(nudRatio.Value) - 1)
        Mmph = 0.6 * Mmph
        Dim GBouY As Double, GBminY As Double, Gdif As Double
        GBouY = gb.StopValue
        GBminY = gb.StartValue
        Gdif = GBouY - GBminY

        ReDim Dat_s(Dat.GetUpperBound(0), Dat.GetUpperBound(1), Dat.GetUpperBound(2))

        For i = 0 To Dat.GetUpperBound(0)
            For j = 0 To Dat.GetUpperBound(1)
                For k = 0 To Dat.GetUpperBound(2)
                    If Dat(i, j, k) > cNoData Then
                        If Mmph = 0 Then        ' zero div
                            Dat_s(i, j, k) = Msz
                        Else
                            Dim dif As Double = Dat(i, j, k) - GBminY
                            If dif > 0 Then
                                ' Values above the stop value give a fraction above 1 and so
                                ' figures larger than Msz.
                                Dat_s(i, j, k) = Msz * (dif / Gdif) ^ Mmph
                            Else
                                ' Cells at or below the start value use a fixed fraction of 0.01,
                                ' so they stay small but present; with Mmph 1.2 that is about Msz
                                ' * 0.004.
                                Dim minimum As Double = 0.01
                                Dat_s(i, j, k) = Msz * minimum ^ Mmph
                            End If
                        End If
                    End If
                Next
            Next
        Next

    End Sub
#End Region


#Region "SetInstanceDate"

    ''' <summary>
    ''' Packs the visible part of the grid into fig.Instance and sets fig.InstanceCount. Static
    ''' variables remember the last index range and transparency across calls; when neither changed
    ''' and Change is False on entry it returns at once, leaving fig untouched and Change False.
    ''' Otherwise it stores the new range and sets Change True so InitInstanceBuffer uploads.
    ''' </summary>
    Private Sub SetInstanceDate(ByRef Change As Boolean)
        If Dat_c Is Nothing Then Exit Sub
        If Dat_c.Length = 0 Then Exit Sub

        Static IX_s As Integer = 0
        Static IX_e As Integer = 0
        Static IY_s As Integer = 0
        Static IY_e As Integer = 0
        Static IZ_s As Integer = 0
        Static IZ_e As Integer = 0

        Dim ix, iy, iz, ie_x, ie_y, ie_z As Integer
        Dim Lx, Ly As Single
        Dim xp As Integer, yp As Integer
        Dim Xpos As Single, ypos As Single, zpos As Single

        Dim cntx As Single, cnty As Single, cntz As Single

        Dim mMinx As Single, mMaxx As Single
        Dim mMiny As Single, mMaxy As Single
        Dim mMinz As Single, mMaxz As Single
        Dim mMaxs As Double

        ' nudTrsp is a percentage: 50 gives alpha 0.5 on every instance colour.
        Dim tp As Single = nudTrsp.Value / 100
        Static tpy As Single = 0
        If tp <> tpy Then Change = True
        tpy = tp

        ' Dat index setting
        ix = Int(hs_x_s.Value / hs_x_s.LargeChange) - 1
        ' Scroll values become zero-based grid indices by dividing by LargeChange (itv) and
        ' subtracting one; with itv 4, values 4 to 7 give index 0 and 200 to 203 give 49.
        ie_x = Int(hs_x_e.Value / hs_x_e.LargeChange) - 1
        iy = Int(hs_y_s.Value / hs_y_s.LargeChange) - 1
        ie_y = Int(hs_y_e.Value / hs_y_e.LargeChange) - 1
        iz = Int(hs_z_s.Value / hs_z_s.LargeChange) - 1
        ie_z = Int(hs_z_e.Value / hs_z_e.LargeChange) - 1

        ' Continues when a rebuild is forced or any of the six indices differs from the stored
        ' ones.
        If Not (Change OrElse Not (ix = IX_s And ie_x = IX_e And iy = IY_s And ie_y = IY_e And
                    iz = IZ_s And ie_z = IZ_e)) Then Exit Sub

        IX_s = ix : IX_e = ie_x : IY_s = iy : IY_e = ie_y : IZ_s = iz : IZ_e = ie_z
        Change = True

        ' Check InstanceCount
        Dim xl, yl, zl As Integer
        xl = ie_x - ix + 1
        yl = ie_y - iy + 1
        zl = ie_z - iz + 1
        ' Counts every cell in the selected box, valid or not; above one million nothing is shown
        ' until the range changes to a smaller one.
        If xl * yl * zl > 1000000 Then
            fig.InstanceCount = 0
            Exit Sub
        End If
        ' Dat position and Size
        Lx = Me.AreaPos(4)
        Ly = Me.AreaPos(5)
        xp = 0
        yp = 0
        cntx = (Xmax / 2)
        cnty = (Ymax / 2)
        cntz = (Zmax / 2)
        ' Set Max/Min Postion 
        mMinx = 999 : mMaxx = -999
        mMiny = 999 : mMaxy = -999
        mMinz = 999 : mMaxz = -999
        mMaxs = -999
        ' Set Figure.Instance
        For k = iz To ie_z
            For i = ix To ie_x
                For j = iy To ie_y
                    ' Only valid cells become instances and xp advances only for them, so
                    ' instances are packed without gaps, ordered by z outermost, then x, then y
                    ' innermost.
                    If Dat(i, j, k) > cNoData Then
                        ' Position is the AreaPos(0..2) origin plus index times spacing: x grows
                        ' with i by Lx, y with j by Ly, and z decreases with k, also stepping by
                        ' Lx.
                        Xpos = (Me.AreaPos(0) + i * Lx)
                        ypos = (Me.AreaPos(1) + j * Ly)
                        zpos = (Me.AreaPos(2) - k * Lx)
                        ' iPosSize carries the position with the cell's size in w, and iColor the
                        ' colour scaled from 0..255 to 0..1 with the transparency as alpha,
                        ' matching the slot 1 layout from InitVertexLayout.
                        fig.Instance.AryInstances(xp) = New SimpleInstance With {
                            .iPosSize = New Vector4F(Xpos, ypos, zpos, Dat_s(i, j, k)),
                            .iColor = New Vector4F(Me.Dat_c(i, j, k).R / 255,
                                                   Me.Dat_c(i, j, k).G / 255,
                                                   Me.Dat_c(i, j, k).B / 255, tp)}


                        xp += 1

                        Dim mg As Double = 0
                        mMinx = Math.Min(mMinx, Xpos - mg)
                        mMaxx = Math.Max(mMaxx, Xpos + mg)
                        mMiny = Math.Min(mMiny, ypos - mg)
                        mMaxy = Math.Max(mMaxy, ypos + mg)
                        mMinz = Math.Min(mMinz, zpos - mg)
                        mMaxz = Math.Max(mMaxz, zpos + mg)

                        mMaxs = Math.Max(mMaxs, Dat_s(i, j, k))

                    End If
                Next
            Next
        Next
        ' Set Figure.InstanceCount by ValidData
        fig.InstanceCount = xp
    End Sub
#End Region

End Class
