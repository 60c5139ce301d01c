''' <summary>
''' Maps an error number to a Japanese message, then either shows it in a message box and returns an
''' empty string, or returns the message unshown; only numbers 1 and 6 get an exclamation icon and
''' title.
''' </summary>
Module ErrMsg
	Public Function ErrCall(ByVal ErrNum As Integer, ByVal DispF As Boolean) As String

		Dim Msg As String = ""
		Dim Style As Integer = 0
		Dim Title As String = ""

		Select Case ErrNum

			Case 1
				Msg = "SolidWorksを起動してください"
				Style = MsgBoxStyle.Exclamation
				Title = "連続変換ツール"
			Case 3
				Msg = "変換元のデータの構成ファイルが不完全です"
			Case 4
				Msg = "変換元のファイルが開けません"
			Case 5
				Msg = "シート名にファイル名として不正な文字があります"
			Case 6
				Msg = "不正な処理を検知しました"
				Style = MsgBoxStyle.Exclamation
				Title = "連続変換ツール"
			Case 7
				Msg = "その図面は移動または削除されています"
			Case 8
				Msg = "変換元のファイルが開けません。ファイルのバージョンを確認して下さい"
			Case 20
				Msg = "PDMから取得できません。"
			' Case 2 has no body, so it leaves the message empty, the same as any unmatched
			' number.
			Case 2
		End Select

		If DispF = True Then
			ErrCall = ""
			MsgBox(Msg, Style, Title)
		Else
			ErrCall = Msg
		End If

	End Function
End Module
