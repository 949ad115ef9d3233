' Tracks optional features, each recognized by a marker file in the application's startup folder,
' and records whether the feature is present along with a version string. The check routines set
' the flags, so OptionValid reports False until one of them has run for that entry.
Option Compare Text

Module mOptionCheck
    Public Structure OptInfo
        Dim Name As String
        Dim valid As Boolean
        Dim Version As String
        Dim CheckFile As String
    End Structure

    Public Options() As OptInfo = New OptInfo() _
    {
        New OptInfo() With {.Name = "ELT-400(w7904A)", .valid = False, .Version = "", .CheckFile = "7904A_WM9500_App.exe"},
        New OptInfo() With {.Name = "3D Mapping", .valid = False, .Version = "", .CheckFile = "3D_Effect.fxo"}
    }

    Public ReadOnly Property OptionValid(OptionName As String) As Boolean
        Get
            Dim mOpt As OptInfo
            For Each mOpt In Options
                ' Case-insensitive substring test that returns the first entry containing the
                ' query, so "3d" finds 3D Mapping. An empty name matches the first entry.
                If mOpt.Name.ToUpper.Contains(OptionName.ToUpper) Then
                    Return mOpt.valid
                End If
            Next
            Call Logging.Write("UnNone OptionName [" & OptionName & "] in Options", Logging.Level.Msg)
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Check Option Defined In Options
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CheckOptions()
        Dim ExePath As String = Application.StartupPath
        Dim idx As Integer
        ' Indexing the array, rather than For Each, lets With change the stored structures in
        ' place. A missing file never resets valid to False.
        For idx = 0 To Options.Length - 1 Step 1
            With Options(idx)
                Dim FullFileName As String = IO.Path.Combine(ExePath, .CheckFile)
                If IO.File.Exists(FullFileName) Then
                    .valid = True
                    If .Version = "" Then
                        .Version = IO.File.GetLastWriteTime(FullFileName).ToString("yyyy/MM/dd")
                    End If
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Updates the caller's structure through ByRef. The file's version resource is preferred, and
    ''' its last-write date is used when the resource is absent or cannot be read.
    ''' </summary>
    Public Sub CheckOption(ByRef opt As OptInfo)
        Dim ExePath As String = Application.StartupPath
        With opt
            Dim FullFileName As String = IO.Path.Combine(ExePath, .CheckFile)
            If IO.File.Exists(FullFileName) Then
                .valid = True
                Try
                    Dim fV As FileVersionInfo = FileVersionInfo.GetVersionInfo(FullFileName)
                    If fV.FileVersion IsNot Nothing Then
                        .Version = fV.FileVersion
                    Else
                        .Version = ""
                    End If
                Catch ex As Exception
                    .Version = ""
                End Try
                If .Version = "" Then
                    .Version = IO.File.GetLastWriteTime(FullFileName).ToString("yyyy/MM/dd")
                End If
            End If
        End With
    End Sub
End Module
