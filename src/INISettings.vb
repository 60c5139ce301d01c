' Holds the section and key names and the file name for SetDefault.ini, wrappers over the Win32
' profile-string functions, and the table of export formats. SetChangeType must run before
' ChangeCollection is read: it fills ChangeType with nine display names and extensions and
' rebuilds ChangeCollection, keyed by the same display texts the combo box arrays use.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Module INISettings

	'SetDefault.iniへのアクセスキー

	'セクション名
	Public Const INI_SetList_Section As String = "SetList"
	Public Const INI_SetList_Path As String = "ListPath"

	Public Const INI_CvFile_Section As String = "ConvFile"
	Public Const INI_CvFile_Path As String = "FileFol"

	Public Const INI_Setting_Section As String = "FormSetting"
	Public Const INI_Setting_Folder As String = "SubFolder"

	'SetDefault.iniファイル名
	Public Const INI_FileName As String = "SetDefault.ini"

	Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

	Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

	Public Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

	Public Const LogFileN As String = "DraneNor.txt"

	Public ComboBoxItem_2D() As String = {"[2D] DXF", "[2D] DWG", "[2D] TIFF", "[2D] PDF", "[2D] eDrawings(2D)"}
	Public ComboBoxItem_3D() As String = {"[3D] IGES", "[3D] eDrawings(3D)", "[3D] Parasolid", "[3D] STEP"}

	''' <summary>
	''' The upper bound 8 gives nine elements, indices 0 to 8, matching the loop in SetChangeType.
	''' </summary>
	Public ChangeType(8) As FileFormat
	Public ChangeCollection As VB.Collection = New VB.Collection

	Public Sub SetChangeType()

		' A new collection is made first because adding an existing key raises an error, so
		' calling SetChangeType twice would otherwise fail.
		ChangeCollection = New VB.Collection

		ChangeType(0).typeName = "[2D] DXF"
		ChangeType(0).extension = ".dxf"

		ChangeType(1).typeName = "[2D] DWG"
		ChangeType(1).extension = ".dwg"

		ChangeType(2).typeName = "[2D] TIFF"
		ChangeType(2).extension = ".tif"

		ChangeType(3).typeName = "[2D] PDF"
		ChangeType(3).extension = ".pdf"

		ChangeType(4).typeName = "[2D] eDrawings(2D)"
		ChangeType(4).extension = ".edrw"

		ChangeType(5).typeName = "[3D] IGES"
		ChangeType(5).extension = ".igs"

		ChangeType(6).typeName = "[3D] eDrawings(3D)"
		ChangeType(6).extension = ".eprt"

		ChangeType(7).typeName = "[3D] Parasolid"
		ChangeType(7).extension = ".x_t"

		ChangeType(8).typeName = "[3D] STEP"
		ChangeType(8).extension = ".step"

		For i As Integer = 0 To 8
			' Item is the extension and key is the display name, so ChangeCollection("[2D] PDF")
			' returns ".pdf".
			ChangeCollection.Add(ChangeType(i).extension, ChangeType(i).typeName)
		Next

	End Sub

	Public Function GetIniString(ByVal garSection As String, ByVal garKey As String, ByVal garFileName As String) As String

		Dim DefaultS As String
		Dim IniStr As String
		Dim ID As Integer

		' A 512-character buffer of nulls receives the value; the API writes a terminating null
		' after it.
		IniStr = New String(Chr(0), 512)
		DefaultS = ""
		ID = GetPrivateProfileString(garSection, garKey, DefaultS, IniStr, 512, garFileName)
		' The result is cut at the first null; when nothing is found the null sits at position 1,
		' so Left takes 0 characters.
		GetIniString = Left(IniStr, InStr(IniStr, Chr(0)) - 1)

	End Function

	''' <summary>
	''' Returns the API result, which is nonzero on success and zero on failure.
	''' </summary>
	Public Function WriteValueString(ByVal garSection As String, ByRef garKey As String, ByVal garValue As String, ByVal garFileName As String) As Integer

		WriteValueString = WritePrivateProfileString(garSection, garKey, garValue, garFileName)

	End Function

	Public Structure FileFormat
		Public typeName As String
		Public extension As String
	End Structure

End Module
