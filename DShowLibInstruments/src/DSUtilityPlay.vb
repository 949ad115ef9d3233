' Wraps the run, stop and pause calls of a filter graph's IMediaControl, ignoring a null graph and
' rethrowing any failure as DSException with a message. Looped playback runs on a worker thread:
' PlayLoopStart hands the graph and an optional callback to PlayLoopMain, which rewinds to
' position 0 each time playback completes. The loop ends when the graph leaves the running state,
' the callback returns True, or an error occurs. PlayLoopStop only joins that thread, so the graph
' should be stopped first.
Imports DShowLib.DSInterface
Imports System.Threading

''' <summary>
''' DS DLL 再生コントロールユーティリティクラス
''' </summary>
Public Module DSUtilityPlay

	''' <summary>
	''' フィルタグラフを再生します。
	''' </summary>
	''' <param name="Grp">フィルタグラフ</param>
	''' <exception cref="DSUtilityException.DSException"></exception>
	Public Sub GraphPlay(ByVal Grp As IGraphBuilder)
		' A null graph is a silent no-op here, as in GraphStop and GraphPause.
		If Grp Is Nothing Then Exit Sub

		Try
			' A failed cast and a failing Run both surface as DSException wrapping the original
			' exception.
			DirectCast(Grp, IMediaControl).Run()
		Catch ex As Exception
			Throw New DSUtilityException.DSException(ex, "再生に失敗しました。")
		End Try
	End Sub

	''' <summary>
	''' フィルタグラフを停止します。
	''' </summary>
	''' <param name="Grp">フィルタグラフ</param>
	''' <exception cref="DSUtilityException.DSException"></exception>
	Public Sub GraphStop(ByVal Grp As IGraphBuilder)
		If Grp Is Nothing Then Exit Sub

		Try
			DirectCast(Grp, IMediaControl).Stop()
		Catch ex As Exception
			Throw New DSUtilityException.DSException(ex, "停止に失敗しました。")
		End Try
	End Sub

	''' <summary>
	''' フィルタグラフを一時停止します。
	''' </summary>
	''' <param name="Grp">フィルタグラフ</param>
	''' <exception cref="DSUtilityException.DSException"></exception>
	Public Sub GraphPause(ByVal Grp As IGraphBuilder)
		If Grp Is Nothing Then Exit Sub

		Try
			DirectCast(Grp, IMediaControl).Pause()
		Catch ex As Exception
			Throw New DSUtilityException.DSException(ex, "一時停止に失敗しました。")
		End Try
	End Sub

#Region "13.4version追加分"

	''' <summary>
	''' フィルタグラフで再生中、終了すると先頭に戻して続けて再生するスレッドを開始します。
	''' </summary>
	''' <param name="Grp">フィルタグラフ</param>
	''' <param name="Callback">コールバック関数</param>
	''' <returns>スレッド</returns>
	Public Function PlayLoopStart(ByVal Grp As IGraphBuilder, Optional ByVal Callback As DelegatePlayLoop = Nothing) As Thread
		' Start playback before this, because the loop quits at its first timeout if the graph is
		' not running.
		Dim rTh As New Thread(New ParameterizedThreadStart(AddressOf PlayLoopMain))
		Dim rData As New PlayLoopData With {.Graph = Grp, .Callback = Callback}
		rTh.Start(rData)

		Return rTh
	End Function

	''' <summary>
	''' ループスレッドの終了を待ちます。
	''' </summary>
	''' <param name="PlayLoopThread">ループスレッド</param>
	Public Sub PlayLoopStop(ByVal PlayLoopThread As Thread)
		If PlayLoopThread IsNot Nothing Then
			' Blocks until PlayLoopMain leaves its loop; while playback keeps repeating, this
			' waits indefinitely.
			PlayLoopThread.Join()
		End If
	End Sub

	Private Class PlayLoopData
		Public Graph As IGraphBuilder
		Public Callback As DelegatePlayLoop
	End Class

	Public Delegate Function DelegatePlayLoop() As Boolean

	Private Sub PlayLoopMain(ByVal PLData As Object)
		Try
			Dim rData As PlayLoopData = TryCast(PLData, PlayLoopData)
			If rData Is Nothing Then Exit Sub

			Dim rEvt As IMediaEvent = TryCast(rData.Graph, IMediaEvent)
			Dim rGrp As IGraphBuilder = rData.Graph

			If rEvt Is Nothing Or rGrp Is Nothing Then Exit Sub

			Dim rCode As Integer
			Dim rState As DSConst.FILTER_STATE
			Do
				' Waits up to 1000 ms; a return of 0 means an event code was written to rCode.
				If rEvt.WaitForCompletion(1000, rCode) = 0 Then
					If rCode <> 1 Then Exit Do

					Dim rPos = TryCast(rData.Graph, IMediaPosition)
					If rPos IsNot Nothing Then
						If rData.Callback IsNot Nothing Then
							' The callback runs on the worker thread, and returning True stops the
							' looping.
							If rData.Callback.Invoke = True Then Exit Do
						End If
						' Rewinds while the graph stays in its run state, so playback restarts
						' from the beginning.
						rPos.put_CurrentPosition(0)
					Else
						Exit Do
					End If
				Else
					' On timeout, polling continues only while the graph is running or busy
					' turning to running; after GraphStop the thread ends within about a second.
					rState = DSUtility.GetGraphState(rGrp)
					If Not (rState = DSConst.FILTER_STATE.Running Or rState = DSConst.FILTER_STATE.BusyToRunning) Then Exit Do
				End If
			Loop
		Catch ex As Exception
			' Errors are swallowed, so the thread simply ends and the caller is not told.
			Exit Sub
		End Try
	End Sub

#End Region

End Module
