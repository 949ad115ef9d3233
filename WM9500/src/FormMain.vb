Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.WindowsAPICodePack.DirectX.Direct2D1

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' シングルトン対応.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared MyInstance As FormMain

    ''' <summary>
    ''' Instance of settings.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly SysInfo As New SystemInfo

    ''' <summary>
    ''' Instance of settings.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly AppInfo As New ApplicationInfo

    ''' <summary>
    ''' Instance of DeviceInfo.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly DevInfo As New DeviceInfo

    ''' <summary>
    ''' Instance of condition setting form.
    ''' </summary>
    ''' <remarks></remarks>
    Private CondInfo As New ConditionInfo

    ''' <summary>
    ''' Setting and correction data.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly CalInfo As New CalibrationInfo

    ''' <summary>
    ''' All axes data of the measuring positions.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly MeasData As New AreaData

    ''' <summary>
    ''' Start time of the measurement.
    ''' </summary>
    ''' <remarks></remarks>
    Private TimeStart As Date

    ''' <summary>
    ''' Path of the data file for temporary saving.
    ''' </summary>
    ''' <remarks></remarks>
    Private PathOfTempData As String

    ''' <summary>
    ''' Path of the data file for saving.
    ''' </summary>
    ''' <remarks></remarks>
    Private PathOfMeasData As String

    ''' <summary>
    ''' Path of the data file for restart.
    ''' </summary>
    ''' <remarks></remarks>
    Private PathOfRebuildData As String

    ''' <summary>
    ''' Flag of abortion measurement.
    ''' </summary>
    ''' <remarks></remarks>
    Private AbortTest As Boolean

    ''' <summary>
    ''' Return value of the condition measurement.
    ''' </summary>
    ''' <remarks></remarks>
    Private IsMeasure As Boolean

    Private PauseNoiseMapDraw As Boolean
    Private IsViewForm As Boolean

    ''' <summary>
    ''' Log object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Log As Logging

    ''' <summary>
    ''' The random number for expressing the unode data by different colors.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly Rand As New System.Random

    ''' <summary>
    ''' The instance for the display of the gradation bar.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly GradientTest As New GradientBar

    ''' <summary>
    ''' Flag for displaying all data.
    ''' </summary>
    ''' <remarks></remarks>
    Private TestDisplayAllFlag As Boolean

    ''' <summary>
    ''' The axis number being in the fixation.
    ''' </summary>
    ''' <remarks></remarks>
    Private TestDisplayFixIndex As Integer

    ''' <summary>
    ''' Only the list reference is fixed by ReadOnly. Boxes can still be added, removed or
    ''' cleared, so readers must not keep indexes across a redraw that refills it.
    ''' </summary>
    Private ReadOnly TestDisplayBarBoxes As New List(Of Rectangle)

    ''' <summary>
    ''' PluginSa.
    ''' </summary>
    ''' <remarks></remarks>
    Private PlugSa As New PluginSa

    ''' <summary>
    ''' PluginTester.
    ''' </summary>
    ''' <remarks></remarks>
    Private PlugTs As New PluginTester

    ''' <summary>
    ''' PluginDio.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly PlugDio As New PluginDio

    ''' <summary>
    ''' PlugWebCamera.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly PlugWebCam As New PluginWebCamera

    ''' <summary>
    ''' Stereo camera.
    ''' </summary>
    ''' <remarks></remarks>
    Private PlugStereoCam As New PluginStereoCamera

    ''' <summary>
    ''' ReadOnly, so this PictureBox can only be created in the declaration or the constructor
    ''' and cannot be swapped later.
    ''' </summary>
    Private ReadOnly PictureMarker As New PictureBox

    ''' <summary>
    ''' Only the array reference is fixed by ReadOnly. Its elements can still be replaced or
    ''' left as Nothing, so each element needs a check before it is used.
    ''' </summary>
    Private ReadOnly LabelTarget(1) As Label
    Private IsLoaded As Boolean

    Private FormR As FormResult

    ''' <summary>
    ''' CtlSaParameter
    ''' </summary>
    ''' <remarks></remarks>
    Private CtlSaParam As CtlSaParameter

    ''' <summary>
    ''' CtlElt400
    ''' </summary>
    ''' <remarks></remarks>
    Private CtlEltParam As CtlElt400

    ''' <summary>
    ''' ReadOnly, so the same MeasureControlInfo object is kept for every measurement run. Its
    ''' contents can still change between runs.
    ''' </summary>
    Private ReadOnly MeasureCtrlInfo As New MeasureControlInfo

    Private DevType As DeviceInfo.DeviceTypeIndex
    ''' <summary>
    ''' ReadOnly, so its value is fixed once the constructor ends and stays the same for the
    ''' life of the form.
    ''' </summary>
    Private ReadOnly MapDataExps As Boolean

    Private isDiffreceData As Boolean
    ''' <summary>
    ''' The trailing space is part of this text. Any comparison or search using it has to
    ''' include that space.
    ''' </summary>
    Private Const DiffTagComment As String = "As a result of subtraction = "

    Private AngleCheck As Boolean

    'ファイル操作パレット
    Private ReadOnly fDataTool As New FormDataTool

    'Stereoカメラが接続されていればTrue
    Private ReadOnly DevStereoCameraConect As Boolean
    ''' <summary>
    ''' ReadOnly, so it can only be set in the constructor. A DIO device connected after the
    ''' form is built does not change this flag, even though WM_DEVICECHANGE messages arrive.
    ''' </summary>
    Private ReadOnly DevDioSwConect As Boolean

#Region "DeviceChanged api constants"
    ''' <summary>
    ''' The Windows message sent when the hardware configuration changes (537 is &amp;H219). The
    ''' DBT_ values below are the event codes carried in its wParam.
    ''' </summary>
    Const WM_DEVICECHANGE = 537
    ''' <summary>
    ''' Carries no device details, only that the device tree changed. Any device list has to be
    ''' read again to learn what changed.
    ''' </summary>
    Const DBT_DEVNODES_CHANGED = 7
    ''' <summary>
    ''' Arrives with lParam pointing to a DEV_BROADCAST_HDR. Only device types registered for
    ''' notification send it with details.
    ''' </summary>
    Const DBT_DEVICEARRIVAL = &H8000
    ''' <summary>
    ''' Asks whether a device may be removed. Answering with BROADCAST_QUERY_DENY refuses the
    ''' removal, and Windows then sends DBT_DEVICEQUERYREMOVEFAILED.
    ''' </summary>
    Const DBT_DEVICEQUERYREMOVE = &H8001
    Const DBT_DEVICEQUERYREMOVEFAILED = &H8002
    ''' <summary>
    ''' Sent when a removal is about to go ahead. The device should not be used from then on.
    ''' </summary>
    Const DBT_DEVICEREMOVEPENDING = &H8003
    ''' <summary>
    ''' Sent after the device has gone. Any handle still open to it is no longer usable.
    ''' </summary>
    Const DBT_DEVICEREMOVECOMPLETE = &H8004
    ''' <summary>
    ''' Carries a device-specific event whose data format belongs to the device's driver.
    ''' </summary>
    Const DBT_DEVICETYPESPECIFIC = &H8005
    ''' <summary>
    ''' Sent to ask for permission to change the hardware configuration.
    ''' </summary>
    Const DBT_QUERYCHANGECONFIG = &H8017
#End Region


    ''' <summary>
    ''' 実行パスを保持
    ''' </summary>
    ''' <remarks></remarks>
    Private ViewerProg As String

    ''' <summary>
    ''' nowTrace
    ''' </summary>
    ''' <remarks></remarks>
    Private nowTrace As New TraceData

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

End Class
