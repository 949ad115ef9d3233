' Builds a difference data set from two measurement data folders. DiffGetDevType reads the device
' type, DiffDataRead loads each folder into an AreaData, and CheckDiffData decides whether the two
' sets may be compared. MakeFolder and CopyDiffFiles prepare the output folder. An
' instrument-specific MakeDiffData routine then subtracts the second set from the first, point by
' point, and writes the result through WriteDiffResult. The Make routines index the second set
' with the first set's X/Y/Z counts, so they rely on the grid-size check in CheckDiffData having
' passed. The instrument branches follow the form-wide InstUnit.Kind, and the rest of the file
' drives the extended-area dialog and the status labels. Option Compare Text makes the = and <>
' string operators in this file ignore case.
Option Compare Text

Imports System.Text
Imports System.IO

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Finds the first SystemInfo.cnf line that begins with TesterModel and maps the text after its
    ''' first comma through DevInfo.GetDeviceType. For example, "TesterModel, Model1" yields
    ''' "Model1". Any read or parse failure is shown to the user and then rethrown.
    ''' </summary>
    Private Function DiffGetDevType(ByVal DataFolder As String) As DeviceInfo.DeviceTypeIndex
        Dim ret As DeviceInfo.DeviceTypeIndex = DeviceInfo.DeviceTypeIndex.None
        ' Data keeps SystemInfo.cnf in its System subfolder, older data in the folder itself.
        Dim SysFolder As String = IO.Path.Combine(DataFolder, "System")
        Dim SystemInfoR As String = IO.Path.Combine(If(IO.Directory.Exists(SysFolder), SysFolder, DataFolder), "SystemInfo.cnf")
        Try
            Dim SysInfoStr() As String = IO.File.ReadAllLines(SystemInfoR, System.Text.Encoding.Default)
            ' String.IndexOf is a method and not an operator, so this prefix match stays
            ' case-sensitive despite Option Compare Text.
            Dim idx As Integer = Array.FindIndex(SysInfoStr, Function(str As String) (str.IndexOf("TesterModel") = 0))
            ' FindIndex returns -1 when no line starts with TesterModel, which leaves the result
            ' as None.
            If idx >= 0 Then
                ' A TesterModel line with no comma makes index 1 out of range, and that error goes
                ' through the catch below.
                Dim tmp As String = SysInfoStr(idx).Split(","c)(1).Trim()
                ret = DevInfo.GetDeviceType(tmp)
            End If
        Catch ex As Exception
            MsgBox("Data Read Error " & vbCrLf & _
                   "   sub  : C" + "heckDiffGetDevTypeDiffData" & vbCrLf & _
                   "   file : " & SystemInfoR & vbCrLf & _
                   "   error: " & ex.Message, MsgBoxStyle.Critical)
            ' Rethrowing leaves the caller to abort the difference run. Returning None here would
            ' look the same as a file with no TesterModel line.
            Throw
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Fills Dat from DataFolder\Result.csv, plus the trace files when the data carries them. All
    ''' reads from Result.csv share one reader, so their order matters.
    ''' </summary>
    Private Sub DiffDataRead(ByVal DataFolder As String, ByRef Dat As AreaData)
        Dim sr As StreamReader = Nothing
        Dim ResultR As String = IO.Path.Combine(DataFolder, "Result.csv")
        Try
            sr = New IO.StreamReader(ResultR, System.Text.Encoding.Default)
            '測定条件読み込み
            Dat.CondInfo.Read(sr, True)
            ' The condition header has to be read first because its X/Y/Z counts size the storage
            ' that ReadData fills from the same stream position.
            Dat.Allocate(Dat.CondInfo.Area.CountX, _
                         Dat.CondInfo.Area.CountY, Dat.CondInfo.Area.CountZ)

            'データ読み込み
            Dat.ReadData(sr, Dat.CondInfo)
            'traceファイル読み込み
            If Dat.IsTrace Then
                ' Trace files are read from the folder itself and not from the Result.csv stream,
                ' which is already consumed at this point.
                Dat.ReadTraces(DataFolder, Dat.CondInfo, Nothing, False)
            End If
        Catch ex As Exception
            MsgBox("Data Read Error " & vbCrLf & _
                   "   sub  : DiffDataRead" & vbCrLf & _
                   "   file : " & ResultR & vbCrLf & _
                   "   error: " & ex.Message, MsgBoxStyle.Critical)
            ' The Finally block below still closes the reader before the exception leaves this
            ' method.
            Throw
        Finally
            If sr IsNot Nothing Then
                sr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Two tiers of checks. A hard mismatch shows a message and raises at once. A soft mismatch
    ''' only sets msg, and the user is asked Yes/No at the end, where No raises. Each soft check
    ''' appends its text to msg, so the prompt shows every mismatch text found, plus
    ''' DiffDataErr8.
    ''' </summary>
    Private Sub CheckDiffData(ByVal Data0 As AreaData, ByVal Data1 As AreaData)
        ' Only the conditions are compared here. The measured values are not checked.
        Dim Cond0 As ConditionInfo = Data0.CondInfo
        Dim Cond1 As ConditionInfo = Data1.CondInfo
        Dim msg As String = ""

        'アレイサイズ判定
        If Cond0.Area.CountX <> Cond1.Area.CountX _
            OrElse Cond0.Area.CountY <> Cond1.Area.CountY _
            OrElse Cond0.Area.CountZ <> Cond1.Area.CountZ Then
            ' Grids of different sizes cannot be paired point by point, so this is a hard stop.
            msg = My.Resources.ResourceFormMain.DiffDataErr2
            MsgBox(msg, MsgBoxStyle.Critical)
            ' Err.Raise reaches the caller as an exception with number vbObjectError, so the rest
            ' of the checks are skipped.
            Err.Raise(vbObjectError, "CheckDiffData", msg)
        End If

        ' The hard checks follow the currently selected instrument kind and not a type stored in
        ' the data. A kind that is not listed gets no hard check.
        Select Case InstUnit.Kind
            Case InstUnit.iKind.NormalSA, _
                 InstUnit.iKind.NRA_SA
                ' The SA difference is taken trace point by trace point, so both sets need traces.
                If Data0.IsTrace = False OrElse _
                     Data1.IsTrace = False Then
                    msg = My.Resources.ResourceFormMain.DiffDataErr9
                    MsgBox(msg, MsgBoxStyle.Critical)
                    Err.Raise(vbObjectError, "CheckDiffData", msg)
                End If
                ' Equal point counts let index i in one trace pair with index i in the other.
                If Cond0.SaParam.TracePoints <> Cond1.SaParam.TracePoints Then
                    msg = My.Resources.ResourceFormMain.DiffDataErr10
                    MsgBox(msg, MsgBoxStyle.Critical)
                    Err.Raise(vbObjectError, "CheckDiffData", msg)
                End If
                ' With equal start and stop frequencies, the same index means the same frequency
                ' in both sets. MakeDiffDataSA builds the frequency axis from the first set alone.
                If Cond0.SaParam.FreqStartHz <> Cond1.SaParam.FreqStartHz OrElse _
                   Cond0.SaParam.FreqStopHz <> Cond1.SaParam.FreqStopHz Then
                    msg = My.Resources.ResourceFormMain.DiffDataErr11
                    MsgBox(msg, MsgBoxStyle.Critical)
                    Err.Raise(vbObjectError, "CheckDiffData", msg)
                End If
            Case InstUnit.iKind.NBM520
                ' Under Option Compare Text these parameter strings are compared without regard to
                ' case.
                If Cond0.SaParam.DefParamValue("Probe") <> Cond1.SaParam.DefParamValue("Probe") Then
                    msg = "Probeが異なっています"
                    MsgBox(msg, MsgBoxStyle.Critical)
                    Err.Raise(vbObjectError, "CheckDiffData", msg)
                End If
                If Cond0.SaParam.DefParamValue("Unit") <> Cond1.SaParam.DefParamValue("Unit") Then
                    msg = "測定時の単位が異なっています"
                    MsgBox(msg, MsgBoxStyle.Critical)
                    Err.Raise(vbObjectError, "CheckDiffData", msg)
                End If
            ' This kind is refused outright, so difference data is never built for it past this
            ' point.
            Case InstUnit.iKind.THM1176
                msg = "This measuring instrument is not supported. "
                MsgBox(msg, MsgBoxStyle.Critical)
                Err.Raise(vbObjectError, "CheckDiffData", msg)
            Case InstUnit.iKind.ELT400
                If Cond0.SaParam.DefParamValue("MODE") <> Cond1.SaParam.DefParamValue("MODE") Then
                    msg = My.Resources.ResourceFormMain.DiffDataErr12
                    MsgBox(msg, MsgBoxStyle.Critical)
                    Err.Raise(vbObjectError, "CheckDiffData", msg)
                End If
            Case InstUnit.iKind.ELTw7904
                ' The sensor unit type must match, and the ELT400 mode mismatch reuses the same
                ' message.
                If Cond0.Sensor.UnitType <> Cond1.Sensor.UnitType Then
                    msg = My.Resources.ResourceFormMain.DiffDataErr12
                    MsgBox(msg, MsgBoxStyle.Critical)
                    Err.Raise(vbObjectError, "CheckDiffData", msg)
                End If
        End Select

        'メジャーメント位置
        If Cond0.Area.AreaStartX <> Cond1.Area.AreaStartX OrElse _
           Cond0.Area.AreaStartY <> Cond1.Area.AreaStartY OrElse _
           Cond0.Area.AreaStartZ <> Cond1.Area.AreaStartZ Then
            ' From here on a mismatch is soft. Each one appends a line to msg and the user decides
            ' at the end.
            msg &= My.Resources.ResourceFormMain.DiffDataErr4 & vbCrLf
        End If

        ' Appending here keeps the position message when both position and step differ.
        If Cond0.Area.MeasStepX <> Cond1.Area.MeasStepX OrElse _
           Cond0.Area.MeasStepY <> Cond1.Area.MeasStepY OrElse _
           Cond0.Area.MeasStepZ <> Cond1.Area.MeasStepZ Then
            msg &= My.Resources.ResourceFormMain.DiffDataErr5 & vbCrLf
        End If

        ' Soft checks on the detailed instrument settings. A single mismatching field adds one
        ' message per instrument kind.
        Select Case InstUnit.Kind
            Case InstUnit.iKind.NormalSA, _
                 InstUnit.iKind.NRA_SA
                ' Any one of these spectrum analyzer settings differing adds the same single
                ' message.
                If Cond0.SaParam.AttAuto <> Cond1.SaParam.AttAuto OrElse _
                    Cond0.SaParam.AttDb <> Cond1.SaParam.AttDb OrElse _
                    Cond0.SaParam.Detector <> Cond1.SaParam.Detector OrElse _
                    Cond0.SaParam.PreAmp <> Cond1.SaParam.PreAmp OrElse _
                    Cond0.SaParam.RbwAuto <> Cond1.SaParam.RbwAuto OrElse _
                    Cond0.SaParam.RbwHz <> Cond1.SaParam.RbwHz OrElse _
                    Cond0.SaParam.ReferenceLevel <> Cond1.SaParam.ReferenceLevel OrElse _
                    Cond0.SaParam.ReferenceLevelOffset <> Cond1.SaParam.ReferenceLevelOffset OrElse _
                    Cond0.SaParam.SweepCount <> Cond1.SaParam.SweepCount OrElse _
                    Cond0.SaParam.SweepTimeAuto <> Cond1.SaParam.SweepTimeAuto OrElse _
                    Cond0.SaParam.SweepTimeMs <> Cond1.SaParam.SweepTimeMs OrElse _
                    Cond0.SaParam.TraceMode <> Cond1.SaParam.TraceMode OrElse _
                    Cond0.SaParam.VbwAuto <> Cond1.SaParam.VbwAuto OrElse _
                    Cond0.SaParam.VbwHz <> Cond1.SaParam.VbwHz Then
                    msg &= My.Resources.ResourceFormMain.DiffDataErr6 & vbCrLf
                End If
            Case InstUnit.iKind.THM1176
                ' The comparison starts at entry 1, so entry 0 takes no part, and it runs over the
                ' first set's entry count.
                For i As Integer = 1 To Cond0.SaParam.DefParam.Length - 1
                    If Cond0.SaParam.DefParamVal(i) <> Cond1.SaParam.DefParamVal(i) Then
                        ' No line break is added here, so DiffDataErr8 follows this text directly.
                        msg &= "THM1176の設定条件が異なっています"
                        ' One differing entry is enough, and stopping keeps the message from being
                        ' added more than once.
                        Exit For
                    End If
                Next
            Case InstUnit.iKind.ELT400
                ' Entries 0 and 1 are left out of this comparison.
                For i As Integer = 2 To Cond0.SaParam.DefParam.Length - 1
                    If Cond0.SaParam.DefParamVal(i) <> Cond1.SaParam.DefParamVal(i) Then
                        msg &= My.Resources.ResourceFormMain.DiffDataErr7 & vbCrLf
                        Exit For
                    End If
                Next
            Case InstUnit.iKind.ELTw7904
                ' The tester parameters are compared field by field, and the same message as
                ' ELT400 is used.
                If Cond0.TesterParam.Detector <> Cond1.TesterParam.Detector OrElse _
                Cond0.TesterParam.LowCutFreq <> Cond1.TesterParam.LowCutFreq OrElse _
                Cond0.TesterParam.OperatingMode <> Cond1.TesterParam.OperatingMode OrElse _
                Cond0.TesterParam.Range <> Cond1.TesterParam.Range Then
                    msg &= My.Resources.ResourceFormMain.DiffDataErr7 & vbCrLf
                End If
        End Select
        If msg <> "" Then
            msg = msg + My.Resources.ResourceFormMain.DiffDataErr8
            ' Yes lets the run continue with the mismatches accepted. No aborts it with the
            ' collected text as the error message.
            If (MsgBox(msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical)) = MsgBoxResult.No Then
                Err.Raise(vbObjectError, "CheckDiffData", msg)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Leaves FolderName existing and empty. An existing folder is emptied rather than recreated.
    ''' </summary>
    Private Sub MakeFolder(ByVal FolderName As String)
        Try
            If Not Directory.Exists(FolderName) Then
                Directory.CreateDirectory(FolderName)
            Else
                ClearFolder(FolderName)
            End If
        Catch ex As Exception
            ' The message names MakeDiffFolder whatever the real caller is, and the error is
            ' rethrown.
            MsgBox("Error " & vbCrLf & _
                   "   sub  : " & "MakeDiffFolder" & vbCrLf & _
                   "   Folder : " & FolderName & vbCrLf & _
                   "   error: " & ex.Message, MsgBoxStyle.Critical)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every top-level file and subfolder entry of FolderName. A folder that does not exist
    ''' is left alone without error.
    ''' </summary>
    Private Sub ClearFolder(ByVal FolderName As String)
        Try
            If Directory.Exists(FolderName) Then
                Dim DirInfo As New System.IO.DirectoryInfo(FolderName)
                Dim aFSI As System.IO.FileSystemInfo() = _
                        DirInfo.GetFileSystemInfos()
                For Each FSI As System.IO.FileSystemInfo In aFSI
                    ' DirectoryInfo.Delete without arguments does not recurse, so a non-empty
                    ' subfolder throws here. That error is reported and rethrown.
                    FSI.Delete()
                Next
            End If
        Catch ex As Exception
            MsgBox("Error " & vbCrLf & _
                   "   sub  : " & "MakeDiffFolder" & vbCrLf & _
                   "   Folder : " & FolderName & vbCrLf & _
                   "   error: " & ex.Message, MsgBoxStyle.Critical)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites existing copies. An empty PathOfMeasData copies nothing. The first failing copy
    ''' stops the remaining ones, and the error is shown in a message box.
    ''' </summary>
    Private Sub CopyDiffFiles(ByRef DiffFolder As String)
        ' PathOfMeasData is form state and not a parameter. The files are copied from the
        ' currently loaded measurement.
        If PathOfMeasData = "" Then Return
        Dim SrcFiles() As String = New String() {"BackgroundImage.jpg", _
                                                 "Cal.csv", "SystemInfo.cnf"}
        ' Data keeps these files in its System subfolder, older data in the folder itself; the
        ' difference folder takes them in the folder itself.
        Dim SrcFolder As String = IO.Path.Combine(PathOfMeasData, "System")
        ' When the System subfolder is missing, the data folder itself is used as the source.
        If Not IO.Directory.Exists(SrcFolder) Then SrcFolder = PathOfMeasData
        Try
            For Each Src As String In SrcFiles
                Dim SrcFile As String = IO.Path.Combine(SrcFolder, Src)
                Dim DstFile As String = IO.Path.Combine(DiffFolder, Src)
                ' Passing True overwrites earlier copies, so the step can be repeated into the
                ' same folder. A missing source file throws and ends the loop.
                File.Copy(SrcFile, DstFile, True)
            Next
        Catch ex As Exception
            ' The error is only shown and not rethrown, so the caller carries on after a failed
            ' copy.
            MsgBox("Error " & vbCrLf & _
                   "   sub  : " & "CopyDiffFiles" & vbCrLf & _
                   "   Folder : " & DiffFolder & vbCrLf & _
                   "   error: " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the spectrum difference for each grid point where both sets have a trace. It produces
    ''' Result.csv with one peak row per point and AllTrace.csv with the full difference trace.
    ''' </summary>
    Private Sub MakeDiffDataSA(ByVal DiffFolder As String, _
                               ByVal Data0 As AreaData, _
                               ByVal Data1 As AreaData)
        Try
            Dim MinFreqHz As Double = Data0.CondInfo.SaParam.FreqStartHz
            ' The spacing between points comes from the first set's span. For example, 1 MHz to 2
            ' MHz over 1001 points gives 1000 Hz per point.
            Dim dFreqHz As Double = (Data0.CondInfo.SaParam.FreqStopHz - _
                                     Data0.CondInfo.SaParam.FreqStartHz) / _
                                    (Data0.CondInfo.SaParam.TracePoints - 1)
            ' RefLevAdj is the dBm value of 0 in the first set's Y-axis unit minus that of the
            ' second set's unit. Identical units therefore give 0, and the differences are left
            ' unshifted.
            Dim RefLevAdj As Double = NoiseUnit.ConvertTodBm(0.0, _
                                                             Data0.CondInfo.SaParam.YaxisUnit)
            RefLevAdj -= NoiseUnit.ConvertTodBm(0.0, _
                                                Data1.CondInfo.SaParam.YaxisUnit)
            Dim TraceData_List As New Generic.List(Of String)

            Dim All_TraceData_List As New Generic.List(Of String)

            For x As Integer = 0 To Data0.CountX - 1
                For y As Integer = 0 To Data0.CountY - 1
                    For z As Integer = 0 To Data0.CountZ - 1
                        Dim tr0 As TraceData = Data0.GetTrace(x, y, z)
                        Dim tr1 As TraceData = Data1.GetTrace(x, y, z)

                        ' A point missing a trace in either set is skipped in both output files.
                        If IsNothing(tr0) = False AndAlso IsNothing(tr1) = False Then
                            Dim Tmp As New Generic.List(Of Double)

                            'ノイズレベル算出を行う
                            For i As Integer = 0 To tr0.Count - 1
                                ' The first trace's length drives the loop, which the earlier
                                ' TracePoints check keeps equal to the second trace's length.
                                Tmp.Add((tr0.ListTrace(i) - tr1.ListTrace(i)) + RefLevAdj)
                            Next

                            ' A point without a measured position still has its difference
                            ' computed, but it is written to neither file.
                            Dim MeasPos As Position = Data0.GetMeasPos(x, y, z)

                            If IsNothing(MeasPos) = False Then
                                Dim RefLev As Double = Tmp.Max()
                                ' IndexOf returns the first occurrence, so when the maximum
                                ' repeats, the lowest frequency is used.
                                Dim RefLevIdx As Integer = Tmp.IndexOf(RefLev)
                                ' For example, a peak at index 250 with a 1 MHz start and a 1000
                                ' Hz step gives 1,250,000 Hz.
                                Dim RefLevFreqHz As Double = MinFreqHz + (dFreqHz * RefLevIdx)
                                ' The row is the number 0, X, Y, Z in mm, the peak frequency and
                                ' the peak difference, with a trailing comma to match the header
                                ' written by WriteDiffResult.
                                Dim TempStr As String = String.Format("{0},{1},{2},{3},{4},{5},", 0, _
                                             MeasPos.Xmm, MeasPos.Ymm, MeasPos.Zmm, RefLevFreqHz, RefLev)
                                TraceData_List.Add(TempStr)

                                Dim Direct As Direction = Data0.GetMeasDirect(x, y, z)
                                ' A missing orientation is written as zeros, so every AllTrace row
                                ' keeps the same column layout.
                                If IsNothing(Direct) Then
                                    Direct = New Direction(0, 0, 0)
                                End If

                                '3. AllTrace.csv
                                Dim trlist As New Generic.List(Of Double)

                                ' An AllTrace row holds the grid indices, the position in mm, then
                                ' pitch, roll and yaw, and then every difference value. For
                                ' example, grid point (1,0,2) starts with "1,0,2".
                                trlist.AddRange(New Double() {x, y, z})
                                trlist.AddRange(New Double() {MeasPos.Xmm, MeasPos.Ymm, MeasPos.Zmm})
                                trlist.AddRange(New Double() {Direct.Pitch, Direct.Roll, Direct.Yaw})
                                trlist.AddRange(Tmp)

                                Dim tmpAry As [String]() = Array.ConvertAll(trlist.ToArray(), _
                                    Function(dblVal As [Double]) dblVal.ToString())
                                All_TraceData_List.Add(String.Join(",", tmpAry))
                            End If
                        End If
                    Next
                Next
            Next
            '各義務ファイル及びデータを作成する
            WriteDiffResult(DiffFolder, Data0, TraceData_List.ToArray)
            ' AllTrace.csv is written after Result.csv. A failure in either one clears the whole
            ' folder.
            File.WriteAllLines(IO.Path.Combine(DiffFolder, "AllTrace.csv"), _
                All_TraceData_List.ToArray(), System.Text.Encoding.Default)
        Catch ex As Exception
            Logging.LogError(ex)
            MsgBox("Error " & vbCrLf & _
                   "   sub  : " & "MakeDiffDataSA" & vbCrLf & _
                   "   error: " & ex.Message, MsgBoxStyle.Critical)
            ' Emptying the folder keeps a partial result from being mistaken for a complete one
            ' before the error is rethrown.
            ClearFolder(DiffFolder)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes Result.csv with an empty [Tag] section, the first set's condition sections, and a
    ''' [Data] section made of the given rows. An existing file is overwritten.
    ''' </summary>
    Public Sub WriteDiffResult(ByVal PathData As String, ByVal Data0 As AreaData, ByVal Resultstr() As String)
        Dim sw As StreamWriter = Nothing
        Try
            Dim FileName As String = Path.Combine(PathData, "Result.csv")
            ' False means the file is replaced and not appended to. The Finally block releases the
            ' file even when a write fails.
            sw = New StreamWriter(FileName, False, System.Text.Encoding.Default)
            'Tagの書き込み
            sw.WriteLine("[Tag]")
            sw.WriteLine("")

            Data0.CondInfo.WriteExceptTag(sw)

            'データ部書込み
            sw.WriteLine("[Data]")
            ' Only spectrum analyzer data gets a plain Diff header. All other types get the unit
            ' in the header, chosen by the tester operating mode.
            If Data0.DevType = DeviceInfo.DeviceTypeIndex.Sa Then
                sw.WriteLine("# Number,X,Y,Z,xValue[Hz],Diff,")
            Else
                Dim unit As String = ""
                Select Case Data0.CondInfo.TesterParam.OperatingMode
                    ' Both Timer and Continuous mode label the difference in T. Any other mode
                    ' labels it in %.
                    Case Plugin.Driver.FieldTesterParameter.OperatingModeType.Timer
                        unit = "T"
                    Case Plugin.Driver.FieldTesterParameter.OperatingModeType.Continuous
                        unit = "T"
                    Case Else
                        unit = "%"
                End Select
                sw.WriteLine("# Number,X,Y,Z,xValue[Hz],Diff[" & unit & "],")
            End If
            For Each Str As String In Resultstr
                sw.WriteLine(Str)
            Next
        Catch ex As Exception
            Logging.LogError(ex)
            ' Errors are logged and passed on, so the caller's catch decides about clearing the
            ' folder.
            Throw
        Finally
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' For each grid point with data in both sets, writes a difference trace file through NrdData
    ''' and adds a summary row to Result.csv. Entry 1 of the first trace is taken as its unit code.
    ''' </summary>
    Private Sub MakeDiffDataTS(ByVal DiffFolder As String, _
                               ByVal Data0 As AreaData, _
                               ByVal Data1 As AreaData)
        Try
            Dim TraceData_List As New Generic.List(Of String)
            For x As Integer = 0 To Data0.CountX - 1
                For y As Integer = 0 To Data0.CountY - 1
                    For z As Integer = 0 To Data0.CountZ - 1
                        'trace
                        Dim tr0 As NrdData = Data0.GetTraceNrd(x, y, z)
                        Dim tr1 As NrdData = Data1.GetTraceNrd(x, y, z)
                        If IsNothing(tr0) = False AndAlso IsNothing(tr1) = False Then
                            Dim tr0All As Generic.List(Of Double) = tr0.AllTrace
                            Dim tr1All As Generic.List(Of Double) = tr1.AllTrace
                            Dim pvalsum0 As Double = tr0.Exposure 'logの合計値（パワーの合計値ではない）
                            Dim pvalsum1 As Double = tr1.Exposure 'logの合計値（パワーの合計値ではない）
                            ' Any unit code other than 0, 1 or 2 keeps this plain subtraction of
                            ' the exposure values.
                            Dim Result As Double = pvalsum0 - pvalsum1 'logの段階で差を求めているので
                            Select Case tr0All(1)
                                Case 0 'nW/m2
                                    Result = pvalsum0 - pvalsum1 'logの段階で差を求めているので
                                Case 1 'uW/m2
                                    ' Both values are scaled by the same factor, so this reduces
                                    ' to 10*log10(p0/p1). For example, 200 against 100 gives about
                                    ' 3.01 dB.
                                    Result = 10 * (Math.Log10(pvalsum0 / 1000000.0) _
                                            - Math.Log10(pvalsum1 / 1000000.0)) 'logの段階で差を求めているので
                                Case 2 'mW/m2
                                    Result = 10 * (Math.Log10(pvalsum0 / 1000) _
                                             - Math.Log10(pvalsum1 / 1000)) 'logの段階で差を求めているので
                            End Select
                            Dim TraceDatatmp As New Generic.List(Of String)
                            ' The file starts with the exposure difference, the unit code and the
                            ' literal dB. The per-sample values follow.
                            TraceDatatmp.Add(Result.ToString) 'Integral対象外
                            TraceDatatmp.Add(tr0All(1).ToString) 'Integral対象外
                            TraceDatatmp.Add("dB")
                            ' Samples run from entry 3 of the first trace to its end, as a dB
                            ' ratio. For example, 10 against 1 gives 10. The second trace must be
                            ' at least as long.
                            For i As Integer = 3 To tr0.AllTrace.Count - 1
                                TraceDatatmp.Add((10 * (Math.Log10(tr0All(i)) _
                                                        - Math.Log10(tr1All(i)))).ToString)
                            Next
                            Dim TraceTmp As New NrdData()
                            TraceTmp.TraceStr = New StringBuilder(String.Join(",", TraceDatatmp.ToArray))
                            ' The output file name comes from the first set's naming for the same
                            ' grid point, placed in the difference folder.
                            Dim TmpFileName As String = IO.Path.Combine(DiffFolder, Data0.CreateFileName(x, y, z))
                            ' The trace file is written even when the point has no position,
                            ' unlike the Result.csv row below.
                            TraceTmp.Write(TmpFileName, True)

                            Dim MeasPos As Position = Data0.GetMeasPos(x, y, z)

                            If IsNothing(MeasPos) = False Then
                                ' The row holds the number 0, X, Y, Z and the exposure difference,
                                ' with no frequency field.
                                Dim TempStr As String = "0," + MeasPos.Xmm.ToString + _
                                                           "," + MeasPos.Ymm.ToString + _
                                                           "," + MeasPos.Zmm.ToString + _
                                                           "," + Result.ToString + ","
                                TraceData_List.Add(TempStr)
                            End If
                        End If
                    Next
                Next
            Next
            '各義務ファイル及びデータを作成する
            WriteDiffResult(DiffFolder, Data0, TraceData_List.ToArray)
        Catch ex As Exception
            Logging.LogError(ex)
            MsgBox("Error " & vbCrLf & _
                   "   sub  : " & "MakeDiffDataSA" & vbCrLf & _
                   "   error: " & ex.Message, MsgBoxStyle.Critical)
            ClearFolder(DiffFolder)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Follows the layout of MakeDiffDataSA, but each point carries one value. The difference is
    ''' taken between entry 0 of each trace, and the frequency column is fixed at 0.
    ''' </summary>
    Private Sub MakeDiffDataELT400(ByVal DiffFolder As String, _
                                   ByVal Data0 As AreaData, _
                                   ByVal Data1 As AreaData)
        Try
            Dim TraceData_List As New Generic.List(Of String)

            Dim All_TraceData_List As New Generic.List(Of String)

            For x As Integer = 0 To Data0.CountX - 1
                For y As Integer = 0 To Data0.CountY - 1
                    For z As Integer = 0 To Data0.CountZ - 1
                        Dim tr0 As TraceData = Data0.GetTrace(x, y, z)
                        Dim tr1 As TraceData = Data1.GetTrace(x, y, z)


                        If IsNothing(tr0) = False AndAlso IsNothing(tr1) = False Then
                            Dim Tmp As New Generic.List(Of Double)

                            Tmp.Add(tr0.ListTrace(0) - tr1.ListTrace(0))

                            Dim MeasPos As Position = Data0.GetMeasPos(x, y, z)

                            If IsNothing(MeasPos) = False Then
                                ' With a single element, the maximum is just that one difference.
                                Dim RefLev As Double = Tmp.Max()
                                Dim RefLevFreqHz As Double = 0
                                Dim TempStr As String = String.Format("{0},{1},{2},{3},{4},{5},", 0, _
                                             MeasPos.Xmm, MeasPos.Ymm, MeasPos.Zmm, RefLevFreqHz, RefLev)
                                TraceData_List.Add(TempStr)

                                Dim Direct As Direction = Data0.GetMeasDirect(x, y, z)
                                If IsNothing(Direct) Then
                                    Direct = New Direction(0, 0, 0)
                                End If

                                '3. AllTrace.csv
                                Dim trlist As New Generic.List(Of Double)

                                trlist.AddRange(New Double() {x, y, z})
                                trlist.AddRange(New Double() {MeasPos.Xmm, MeasPos.Ymm, MeasPos.Zmm})
                                trlist.AddRange(New Double() {Direct.Pitch, Direct.Roll, Direct.Yaw})
                                ' The AllTrace row therefore ends with exactly one difference
                                ' value.
                                trlist.AddRange(Tmp)

                                Dim tmpAry As [String]() = Array.ConvertAll(trlist.ToArray(), _
                                    Function(dblVal As [Double]) dblVal.ToString())
                                All_TraceData_List.Add(String.Join(",", tmpAry))
                            End If
                        End If
                    Next
                Next
            Next
            '各義務ファイル及びデータを作成する
            WriteDiffResult(DiffFolder, Data0, TraceData_List.ToArray)
            File.WriteAllLines(IO.Path.Combine(DiffFolder, "AllTrace.csv"), _
                All_TraceData_List.ToArray(), System.Text.Encoding.Default)
        Catch ex As Exception
            Logging.LogError(ex)
            MsgBox("Error " & vbCrLf & _
                   "   sub  : " & "MakeDiffDataSA" & vbCrLf & _
                   "   error: " & ex.Message, MsgBoxStyle.Critical)
            ClearFolder(DiffFolder)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Picks one of ten sample files, Trace00 to Trace09, in the DummyData folder under the program
    ''' folder and returns its text.
    ''' </summary>
    Private Function Ts_Get_DbgData() As StringBuilder
        Dim filenum As Integer
        Dim filename As String
        Dim strt As New StringBuilder()
        ' Rnd with a positive argument returns the next value in [0,1). Scaling and truncating
        ' gives 0 to 9, so 0.37 becomes 3 and the file Trace03.csv.
        filenum = CInt(Int(Rnd(Now.Millisecond) * 10))
        filename = Path.Combine(ApplicationInfo.ExecFolder, _
                                "DummyData\ELT-400+7904A\Trace" & filenum.ToString("00") & ".csv")
        Try
            strt.Append(File.ReadAllText(filename, System.Text.Encoding.Default))
        Catch ex As Exception
            ' A failed read returns Nothing instead of raising, so a caller must test for it.
            strt = Nothing
        End Try
        Return strt
    End Function

    ''' <summary>
    ''' Seeds the extended-area settings from the form controls, opens the extended-area dialog, and
    ''' on OK stores its result back into CondInfo.Area.
    ''' </summary>
    Private Sub BtnExAreaSet_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles btnExAreaSet.Click
        Using f As New FormAreaSetEx()
        f.PlugStereoCam = PlugStereoCam
        f.PlugDio = PlugDio

        ' Pitch on every axis equals the step and the check radius is half of it. For example, a
        ' step of 10 gives pitch 10 and radius 5.
        Dim StepPitch As Double = Convert.ToDouble(NumericCondStep.Value)
        '測定条件初期設定
        CondInfo.Area.ExArea.mXPitch = StepPitch
        CondInfo.Area.ExArea.mXCheckR = StepPitch / 2
        CondInfo.Area.ExArea.mYPitch = StepPitch
        CondInfo.Area.ExArea.mYCheckR = StepPitch / 2
        CondInfo.Area.ExArea.mZPitch = StepPitch
        CondInfo.Area.ExArea.mZCheckR = StepPitch / 2

        ' These values are written into CondInfo before the dialog opens, so they remain even when
        ' the dialog is cancelled.
        CondInfo.Area.ExArea.mYStart = Convert.ToDouble(NumericCondHeightLower.Value)
        CondInfo.Area.ExArea.mYStop = Convert.ToDouble(NumericCondHeightUpper.Value)

        ' A start and stop that are both 0 count as unset, and they are filled from the normal
        ' area range.
        If CondInfo.Area.ExArea.mXStart = 0 AndAlso CondInfo.Area.ExArea.mXStop = 0 Then
            CondInfo.Area.ExArea.mXStart = CondInfo.Area.AreaStartX
            CondInfo.Area.ExArea.mXStop = CondInfo.Area.AreaStopX
        End If

        If CondInfo.Area.ExArea.mZStart = 0 AndAlso CondInfo.Area.ExArea.mZStop = 0 Then
            CondInfo.Area.ExArea.mZStart = CondInfo.Area.AreaStartZ
            CondInfo.Area.ExArea.mZStop = CondInfo.Area.AreaStopZ
        End If

        f.SetData(CondInfo.Area)

        If f.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            'OK時の処理
            CondInfo.Area.CopyFrom(f.GetData())
            DispNoiseCond()
        End If
        End Using
        'ステータス表示
        SetBtnExAreaSetText()
    End Sub

    ''' <summary>
    ''' Shows on the button whether the extended area is in effect. When it is, the height inputs
    ''' are locked to its Y range, and when it is not, they are unlocked and show the normal area
    ''' heights.
    ''' </summary>
    Private Sub SetBtnExAreaSetText()
        If CondInfo.Area.ExArea.ExAreaEffect Then
            btnExAreaSet.Image = My.Resources._109_AllAnnotations_Default_16x16_72
            NumericCondHeightLower.Enabled = False
            NumericCondHeightUpper.Enabled = False

            ' NumericUpDown.Value throws ArgumentOutOfRangeException if the value lies outside the
            ' control's minimum and maximum.
            NumericCondHeightLower.Value = CDec(CondInfo.Area.ExArea.mYStart)
            NumericCondHeightUpper.Value = CDec(CondInfo.Area.ExArea.mYStop)
        Else
            btnExAreaSet.Image = My.Resources._109_AllAnnotations_Error_16x16_72
            NumericCondHeightLower.Enabled = True
            NumericCondHeightUpper.Enabled = True

            NumericCondHeightLower.Value = CDec(CondInfo.Area.HeightLower)
            NumericCondHeightUpper.Value = CDec(CondInfo.Area.HeightUpper)
        End If
    End Sub

    ''' <summary>
    ''' Switching the labels on also resets the pitch, roll and yaw texts to +000. Only the pitch
    ''' and roll colors are set back to black.
    ''' </summary>
    Private Sub SetStatusLabelVisivle(ByVal OnOff As Boolean)
        If OnOff Then
            StatusLabelPitch.Visible = True
            StatusLabelRoll.Visible = True
            StatusLabelYaw.Visible = True
            StatusLabelPitch.Text = "Pit:+000"
            StatusLabelRoll.Text = "Rol:+000"
            StatusLabelYaw.Text = "Yaw:+000"
            StatusLabelPitch.ForeColor = System.Drawing.Color.Black
            StatusLabelRoll.ForeColor = System.Drawing.Color.Black
        Else
            StatusLabelPitch.Visible = False
            StatusLabelRoll.Visible = False
            StatusLabelYaw.Visible = False
        End If
    End Sub
End Class
