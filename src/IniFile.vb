''' <summary>
''' Reading and writing of INI settings files.
''' </summary>
Module IniFile

	''' <summary>
	''' ANSI import of the profile reader; it copies the value into the buffer passed as
	''' lpReturnedString, ends it with a null character and returns the count of characters copied.
	''' </summary>
	Private Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

	Public Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

	Private _executingModule As Object = Reflection.Assembly.GetExecutingAssembly().GetModules()(0)
	Public _dataFolder As String = IO.Path.GetDirectoryName(CStr(CallByName(_executingModule, "", CallType.Get))) & ""
	Public _dataFolderValue As String = _dataFolder
	Private _defaultFileName As String = ""
	''' <summary>
	''' Built once when the module starts, so later changes to _dataFolderValue do not change this
	''' path.
	''' </summary>
	Private _defaultFilePath As String = _dataFolderValue + _defaultFileName

	Public Function ReadIniString(ByVal App As String, ByVal Key As String, ByVal DefaultString As String, ByVal ReturnedString As String, ByVal IniFileName As String) As String
		' Pads the buffer to 256000 characters so the API has room to write into it.
		ReturnedString = LSet(ReturnedString, 256000)
		'Call the API, which returns the characters actually copied into
		'the buffer.
		If IniFileName = String.Empty Then
			' An empty file name falls back to _defaultFilePath.
			GetPrivateProfileString(App, Key, DefaultString, ReturnedString, Len(ReturnedString), _defaultFilePath)
		Else
			GetPrivateProfileString(App, Key, DefaultString, ReturnedString, Len(ReturnedString), IniFileName)
		End If
		' Keeps the text before the first null, e.g. "abc" plus a null gives InStr 4, so Left
		' takes 3 characters.
		Return Left(ReturnedString, InStr(ReturnedString, Chr(0)) - 1)
	End Function

	Public Function WriteIniString(ByVal App As String, ByVal Key As String, ByVal Value As String, ByVal InitialFile As String) As Boolean
		If InitialFile = String.Empty Then
			' A nonzero API result becomes True and zero becomes False.
			WriteIniString = CBool(WritePrivateProfileString(App, Key, Value, _defaultFilePath))
		Else
			WriteIniString = CBool(WritePrivateProfileString(App, Key, Value, _
			   InitialFile))
		End If
	End Function

	''' <summary>
	''' Returns _dataFolder plus "\BKINI" in both branches, creating that folder first if it does
	''' not exist.
	''' </summary>
	Friend Function EnsureDataFolder() As String
		Dim sPath As String
		sPath = _dataFolder & "\BKINI"
		If IO.Directory.Exists(sPath) Then
			EnsureDataFolder = sPath
		Else
			IO.Directory.CreateDirectory(sPath)
			EnsureDataFolder = sPath
		End If
	End Function
End Module
