' Decides whether the tool may run by pairing per-user registry bookkeeping with checks exported
' by btm64si.dll. Under the CKIT key, LicCheck reads 01 (last attempt time), 02 (run mode text)
' and 03 (last countdown date). It calls environment initialisation and then the regular license
' check, storing "Collection Kit" in 02 on success and "Colection Kit" on failure.
' NeedShowCountDown limits the countdown dialog to once per calendar day.
Imports Microsoft.Win32


Module MTimeCheck

	Public Const PROGRAM_ID As String = "BTKIT0010100SWCK2010"
	Public Const FLAG_TRIAL As String = "0"
	Public Const SW_TERGET_VERSION As String = "SW2023/SW2024/SW2025"
	Public Const TRIAL_DURATION As String = "30"

	Private Declare Function sShowCountDownDialog Lib "btm64si.dll" (ByVal szProgramID As String, ByVal sMode As String) As Boolean
	Private Declare Function swRegularLicenseCheck2 Lib "btm64si.dll" (ByVal szProgramID As String) As Boolean
	Private Declare Function sEnviromentInitialize Lib "btm64si.dll" (ByVal szProgramID As String, ByVal szTrialOnly As String, ByVal szTarget As String, ByVal szUseDay As String) As Boolean

	Public ReadOnly DefautDate As DateTime = CDate("2010/03/01")
	Public Function LicCheck(ByVal isBootSequence As Boolean) As Boolean
		Try

            Dim Key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\CKIT\BTKIT0010100SWCK2010", True)

			
			Dim lastDate As String
			Dim lastCheckdate As String
			Dim runMode As String

			If Key Is Nothing Then
				Key = Registry.CurrentUser.CreateSubKey("Software\CKIT\BTKIT0010100SWCK2010")
                Key.SetValue("01", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
                Key.SetValue("02", "Collection Kit")
				Key.SetValue("03", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
				' A new key has no countdown date, so the fixed default makes NeedShowCountDown
				' true on the first successful run.
				lastCheckdate = DefautDate
			Else
				lastDate = Key.GetValue("01", DefautDate)
				runMode = Key.GetValue("02", "Colection Kit")
				lastCheckdate = Key.GetValue("03", DefautDate)
                Dim lastdDateT As DateTime = CDate(lastDate)
                ' The clock is passed through the stored format, giving whole-second precision; a
                ' stored 10:00:00 and a current 10:00:20 give 20 seconds.
                Dim currentTime As TimeSpan = CDate(Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss")) - lastdDateT

				' A boot call 0 to 30 seconds after a recorded failed attempt is refused without
				' calling the library; a negative span does not match.
				If isBootSequence AndAlso runMode = "Colection Kit" AndAlso currentTime.TotalSeconds >= 0 And currentTime.TotalSeconds <= 30 Then
					Return False
				End If

			End If

			' The suppress value is written only when the key is absent, so an existing setting is
			' kept.
			If Registry.CurrentUser.OpenSubKey("Software\BRAVINOR\BTKIT0010100SWCK2010", True) Is Nothing Then
				Registry.CurrentUser.CreateSubKey("Software\BRAVINOR\BTKIT0010100SWCK2010").SetValue("SupressCountDownMessage", "1")
			End If

			If Not sEnviromentInitialize(PROGRAM_ID, FLAG_TRIAL, SW_TERGET_VERSION, TRIAL_DURATION) Then
                Key.SetValue("02", "Colection Kit")
				Return False
			End If

			If Not swRegularLicenseCheck2(PROGRAM_ID) Then
                Key.SetValue("02", "Colection Kit")
				Return False
			End If

			My.Computer.FileSystem.CreateDirectory("c:\Pririmex_SWUtility")
            Key.SetValue("02", "Collection Kit")

			If Not NeedShowCountDown(lastCheckdate) Then
				Return True
			End If

			Key.SetValue("03", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
			Return sShowCountDownDialog(PROGRAM_ID, "0")

		Catch
            Dim Key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\CKIT\BTKIT0010100SWCK2010", True)
            If (Key IsNot Nothing) Then
                Key.SetValue("02", "Colection Kit")
            End If
			Return False
		Finally
            Dim Key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\CKIT\BTKIT0010100SWCK2010", True)
            If (Key IsNot Nothing) Then
                Key.SetValue("01", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
            End If
		End Try

	End Function

	Private Function NeedShowCountDown(ByVal lastCheckdate As DateTime) As Boolean
		' The span runs from midnight of the last check date, so a check at 23:59 followed by a
		' call at 00:01 the next day gives 1 day and shows the dialog.
		Return (CDate(Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss")) - lastCheckdate.Date).Days > 0
	End Function

End Module
