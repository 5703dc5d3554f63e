Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' Wraps the program's file and folder work. It covers shell copy, move and rename through
''' SHFileOperation, and pattern-based copy and delete through System.IO. It also opens files by
''' legacy VB file number and reads and writes whole text, binary, CSV and serialized files. Logging
''' and path splitting complete it. Two fields are shared state: m_OwnerForm supplies the window
''' handle the shell calls need, so it must be set before File_Copy, File_Move or File_Rename, and
''' m_FileName is the default file for the Open functions and is overwritten by Path or ParentPath
''' when they get an argument. MakeFolderAuto combines OpenRead, File_Delete, OpenWrite and
''' MakeFolder to turn an indented outline into a folder tree.
''' </summary>
Module MyFil

	''' <summary>
	''' When True, MakeFolder shows a message box after every CreateDirectory call, including calls
	''' for folders that already exist.
	''' </summary>
	Public TellMakeFolder As Boolean

	''' <summary>
	''' Its Handle becomes the owner window of every SHFILEOPSTRUCT built here, so a Nothing value
	''' makes File_Copy, File_Move and File_Rename fail on m_OwnerForm.Handle.
	''' </summary>
	Private m_OwnerForm As Form
	''' <summary>
	''' Default file for OpenRead, OpenWrite and OpenAppend when they get an empty name, and the
	''' path that Path, PathApp, ParentPath and Parent split.
	''' </summary>
	Private m_FileName As String

	Private Const SHARD_PIDL = &H1
	Private Const SHARD_PATH = &H2
	Private Const BIF_RETURNONLYFSDIRS As Short = 1
	Private Const BIF_DONTGOBELOWDOMAIN As Short = 2
	Private Const MAX_PATH As Short = 260


	Private Declare Function GetWindowsDirectory Lib "kernel32.dll" _
	Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String,
								ByVal nSize As Integer) As Integer

	Private Declare Function GetSystemDirectory Lib "kernel32.dll" _
	Alias "GetSystemDirectoryA" (ByVal lpBuffer As String,
								ByVal nSize As Integer) As Integer

	Private Declare Function GetTempPath Lib "kernel32.dll" _
	Alias "GetTempPathA" (ByVal nBufferLength As Integer,
						 ByVal lpBuffer As String) As Integer

	Private Declare Function SHGetPathFromIDList Lib "shell32.dll" _
	Alias "SHGetPathFromIDList" (ByVal pidl As Integer,
								ByVal pszPath As String) As Integer

	Private Declare Sub SHAddToRecentDocs Lib "shell32.dll" _
						(ByVal uFlag As Integer,
						ByVal pv As Integer)

	''' <summary>
	''' Declared Unicode so the LPWStr fields match the wide entry point; the structure goes by
	''' reference so the shell can write fAnyOperationsAborted back.
	''' </summary>
	<DllImport("shell32.dll", EntryPoint:="SHFileOperation", CharSet:=CharSet.Unicode, SetLastError:=True)>
	Public Function SHFileOperation(<MarshalAs(UnmanagedType.Struct)> ByRef lpFileOp As SHFILEOPSTRUCT) _
						As Integer
	End Function

	Private Declare Function SHBrowseForFolder Lib "Shell32.dll" _
							(ByRef lpbi As BROWSEINFO) _
						  As Integer

	Private Declare Function lstrcat Lib "kernel32" _
							Alias "lstrcatA" _
							(ByVal lpString1 As String,
							 ByVal lpString2 As String) As Integer

	''' <summary>
	''' FOF_DEFAULT works out to &amp;H400 + &amp;H200 + &amp;H10 + &amp;H4 = &amp;H614: no error
	''' dialogs, no prompts to create folders or confirm, and no progress display.
	''' </summary>
	Public Enum FILE_OPERATION_FLAG As UShort
		FOF_MULTIDESTFILES = &H1
		FOF_SILENT = &H4
		FOF_RENAMEONCOLLISION = &H8
		FOF_NOCONFIRMATION = &H10
		FOF_ALLOWUNDO = &H40
		FOF_FILESONLY = &H80
		FOF_SIMPLEPROGRESS = &H100
		FOF_NOCONFIRMMKDIR = &H200
		FOF_NOERRORUI = &H400
		FOF_DEFAULT = FOF_NOERRORUI Or FOF_NOCONFIRMMKDIR Or FOF_NOCONFIRMATION Or FOF_SILENT
	End Enum

	''' <summary>
	''' These are the shell's FO_ operation codes, stored in SHFILEOPSTRUCT.wFunc.
	''' </summary>
	Public Enum FileFuncFlags As UInteger
		FO_MOVE = &H1
		FO_COPY = &H2
		FO_DELETE = &H3
		FO_RENAME = &H4
	End Enum

	' The fields follow one another with natural alignment, as shell32 lays them out for the 64-bit
	' process that an AnyCPU build runs as.
	<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
	Public Structure SHFILEOPSTRUCT
		Public hWnd As IntPtr

		Public wFunc As Integer

		<MarshalAs(UnmanagedType.LPWStr)>
		Public pFrom As String

		<MarshalAs(UnmanagedType.LPWStr)>
		Public pTo As String

		''' <summary>
		''' Takes a FILE_OPERATION_FLAG value; every member fits in 16 bits.
		''' </summary>
		Public fFlags As Short

		''' <summary>
		''' The shell sets this when the user cancels part of the operation.
		''' </summary>
		Public fAnyOperationsAborted As Boolean

		Public hNameMappings As IntPtr

		<MarshalAs(UnmanagedType.LPWStr)>
		Public lpszProgressTitle As String
	End Structure


	Private Structure BROWSEINFO
		Public hWndOwner As Integer
		Public pIDLRoot As Integer
		Public pszDisplayName As Integer
		Public lpszTitle As Integer
		Public ulFlags As Integer
		Public lpfnCallback As Integer
		Public lParam As Integer
		Public iImage As Integer
	End Structure


	Public Sub File_SetForm(Frm As Form)
		m_OwnerForm = Frm
	End Sub

	''' <summary>
	''' The name part of FileName may hold wildcards, e.g. "C:\in\*.csv" copies every matching CSV
	''' into Folder, which is created first. Existing targets are overwritten, and a file that fails
	''' to copy is skipped silently.
	''' </summary>
	Public Sub File_CopyToFolder(ByRef FileName As String, ByRef Folder As String)

		MakeFolder(Folder)

		Dim source_files = System.IO.Directory.GetFiles(
			System.IO.Path.GetDirectoryName(FileName),
			System.IO.Path.GetFileName(FileName)
		)
		For Each file In source_files
			Try
				System.IO.File.Copy(file, System.IO.Path.Combine(Folder, System.IO.Path.GetFileName(file)), True)
			Catch ex As Exception
			End Try
		Next

	End Sub

	Public Sub File_Copy(ByRef FileFrom As String,
						 ByRef FileTo As String,
						 Optional ByRef Flags As FILE_OPERATION_FLAG = FILE_OPERATION_FLAG.FOF_DEFAULT)

		Dim Stru As SHFILEOPSTRUCT
		With Stru
			' Requires m_OwnerForm to have been set through File_SetForm or OwnerForm.
			.hWnd = m_OwnerForm.Handle
			.wFunc = FileFuncFlags.FO_COPY
			' The shell reads pFrom and pTo as lists of null-terminated names ending in an extra
			' null, so both terminators are appended to the single name.
			.pFrom = FileFrom + Chr(0) + Chr(0)
			.pTo = FileTo + Chr(0) + Chr(0)
			.fFlags = Flags
		End With

		SHFileOperation(Stru)

	End Sub

	Public Sub File_Move(ByRef FileFrom As String,
						 ByRef FileTo As String,
						 Optional ByRef Flags As FILE_OPERATION_FLAG = FILE_OPERATION_FLAG.FOF_DEFAULT)

		Dim Stru As SHFILEOPSTRUCT
		With Stru
			.hWnd = m_OwnerForm.Handle
			.wFunc = FileFuncFlags.FO_MOVE
			.pFrom = FileFrom + Chr(0) + Chr(0)
			.pTo = FileTo + Chr(0) + Chr(0)
			.fFlags = Flags
		End With

		SHFileOperation(Stru)

	End Sub

	Public Sub File_Delete(ByRef FileName As String)

		' Same pattern rule as File_CopyToFolder: the name part may hold wildcards, and each match
		' is deleted with failures ignored. A directory part that does not exist makes GetFiles
		' throw.
		Dim source_files = System.IO.Directory.GetFiles(
			System.IO.Path.GetDirectoryName(FileName),
			System.IO.Path.GetFileName(FileName)
		)
		For Each file In source_files
			Try
				System.IO.File.Delete(file)
			Catch ex As Exception
			End Try
		Next

	End Sub

	Public Sub File_Rename(ByRef FileFrom As String,
						   ByRef FileTo As String,
						   Optional ByRef Flags As FILE_OPERATION_FLAG = FILE_OPERATION_FLAG.FOF_DEFAULT)

		Dim Stru As SHFILEOPSTRUCT
		With Stru
			.hWnd = m_OwnerForm.Handle
			.wFunc = FileFuncFlags.FO_RENAME
			.pFrom = FileFrom + Chr(0) + Chr(0)
			.pTo = FileTo + Chr(0) + Chr(0)
			.fFlags = Flags
		End With

		SHFileOperation(Stru)

	End Sub

	Public Enum ENUM_FILE_TYPE
		BINARY
		TEXT
	End Enum


	''' <summary>
	''' Returns an open VB file number, or -1 from ErrorHandler_FileOpen when opening or skipping
	''' fails. For TEXT, Ofst lines are read and discarded first, so the caller's next LineInput
	''' gets line Ofst + 1.
	''' </summary>
	Public Function OpenRead(Optional FileName As String = "",
							 Optional ByRef FileType As ENUM_FILE_TYPE = ENUM_FILE_TYPE.BINARY,
							 Optional ByRef Ofst As Short = 0) As Integer

		Dim i As Integer

		If FileName = "" Then FileName = m_FileName
		Dim Fil = FreeFile()
		On Error GoTo LB_ERR

		Select Case FileType
			Case ENUM_FILE_TYPE.BINARY
				FileOpen(Fil, FileName, OpenMode.Binary, OpenAccess.Read)
				' VB file positions start at 1, so this rewinds to the first byte.
				Seek(Fil, 1)

			Case ENUM_FILE_TYPE.TEXT
				FileOpen(Fil, FileName, OpenMode.Input, OpenAccess.Read)
				Seek(Fil, 1)

				For i = 0 To Ofst - 1
					LineInput(Fil)
				Next
		End Select

		Return Fil

		'Error
LB_ERR:
		' The file number is released before the error is reported, so the caller only has -1 to
		' check.
		FileClose(Fil)
		Return ErrorHandler_FileOpen(FileName)

	End Function

	Public Function OpenWrite(Optional ByRef FileName As String = "",
							  Optional ByRef FileType As ENUM_FILE_TYPE = ENUM_FILE_TYPE.BINARY) As Integer

		Dim Fil As Integer = FreeFile()

		If FileName = "" Then FileName = m_FileName

		' The old file is deleted first because Binary mode opens an existing file without
		' truncating it, which would leave stale bytes past the new data. A missing file makes
		' Kill fail, and that error is ignored.
		On Error Resume Next
		Kill(FileName)
		On Error GoTo 0
		On Error GoTo LB_ERR

		Select Case FileType
			Case ENUM_FILE_TYPE.BINARY
				FileOpen(Fil, FileName, OpenMode.Binary, OpenAccess.Write)

			Case ENUM_FILE_TYPE.TEXT
				FileOpen(Fil, FileName, OpenMode.Output, OpenAccess.Write)

		End Select

		OpenWrite = Fil
		Exit Function

		'Error
LB_ERR:
		OpenWrite = ErrorHandler_FileOpen(FileName)

	End Function

	''' <summary>
	''' Append mode creates the file when it is missing and writes after any existing content.
	''' </summary>
	Public Function OpenAppend(Optional ByRef FileName As String = "") As Integer

		If FileName = "" Then FileName = m_FileName
		Dim Fil As Integer = FreeFile()
		On Error GoTo LB_ERR

		FileOpen(Fil, FileName, OpenMode.Append, OpenAccess.Write)
		Return Fil

		'Error
LB_ERR:
		Return ErrorHandler_FileOpen(FileName)

	End Function

	''' <summary>
	''' Always returns -1, after showing a message chosen by Err.Number. Pressing Cancel runs Stop,
	''' which breaks into the debugger before returning.
	''' </summary>
	Private Function ErrorHandler_FileOpen(ByRef FileName As String) As Short

		If Err.Number Then
			Select Case Err.Number
				Case 55   '指定したファイルは、既に開かれています。
					If MsgBox(FileName & " は、既に開かれています。", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical) <> MsgBoxResult.Cancel Then
					Else
						Stop
					End If

				Case 76  'パスが見つかりません。
					If MsgBox(FileName & " のパスが見つからないです。「書き込み時」", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical) <> MsgBoxResult.Cancel Then
					Else
						Stop
					End If

				Case Else
					If MsgBox("#System Error for Write " & FileName & "!", MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
						Stop
					End If
			End Select
		End If

		Return -1

	End Function


	''' <summary>
	''' Fills Data with as many elements as the caller has already dimensioned, read from the
	''' current position, and returns it. The four siblings below do the same for other element
	''' types.
	''' </summary>
	Public Function ReadFileGet_Byte(Fil As Integer,
									 Data() As Byte) As Byte()

		Dim Temp As Array = Data
		FileGet(Fil, Temp)
		Return Temp

	End Function

	Public Function ReadFileGet_Integer(Fil As Integer, Data() As Integer) As Integer()

		Dim Temp As Array = Data
		FileGet(Fil, Temp)
		Return Temp

	End Function

	Public Function ReadFileGet_Long(Fil As Integer,
									 Data() As Long) As Long()

		Dim Temp As Array = Data
		FileGet(Fil, Temp)
		Return Temp

	End Function

	Public Function ReadFileGet_Decimal(Fil As Integer,
										Data() As Decimal) As Decimal()

		Dim Temp As Array = Data
		FileGet(Fil, Temp)
		Return Temp

	End Function

	Public Function ReadFileGet_String(Fil As Integer,
									   Data() As String) As String()

		Dim Temp As Array = Data
		FileGet(Fil, Temp)
		Return Temp

	End Function


	''' <summary>
	''' Reads the whole file in one Read call. An empty file gives B(-1), a zero-length array.
	''' </summary>
	Public Function ReadBinary(ByRef FileName As String) As Byte()

		Dim oStream As New FileStream(FileName, FileMode.Open, FileAccess.Read)
		Dim B(oStream.Length - 1) As Byte
		oStream.Read(B, 0, B.Length)
		oStream.Close()

		Return B

	End Function

	''' <summary>
	''' Decodes with Encoding.Default unless Enc is given and skips Ofst leading lines. With FlgOsp,
	''' empty lines are dropped and each kept line ends in vbCrLf, e.g. "a", "", "b" gives "a" &amp;
	''' vbCrLf &amp; "b" &amp; vbCrLf.
	''' </summary>
	Public Function ReadText(ByRef FileName As String,
							 Optional Enc As Encoding = Nothing,
							 Optional ByRef Ofst As Short = 0,
							 Optional ByRef FlgOsp As Boolean = False) As String

		Dim Txt = ""

		If Enc Is Nothing Then Enc = Encoding.Default
		Dim i As Integer
		Dim hStreamReader = New StreamReader(FileName, Enc)

		If 0 < Ofst Then
			For i = 0 To Ofst - 1
				hStreamReader.ReadLine()
			Next
		End If

		If FlgOsp Then

			While Not hStreamReader.EndOfStream

				Dim b = hStreamReader.ReadLine()

				If b <> "" Then
					Txt &= b & vbCrLf
				End If
			End While

		Else
			Txt = hStreamReader.ReadToEnd()
		End If

		hStreamReader.Close()

		Return Txt

	End Function

	''' <summary>
	''' Returns the file's lines after skipping Ofst of them. FlgWcm drops lines starting with "//"
	''' and FlgWbl drops empty lines. Either flag switches to line-by-line reading through
	''' MyArr.AddStr.
	''' </summary>
	Public Function ReadToken(Optional ByRef FileName As String = "",
							  Optional Enc As Encoding = Nothing,
							  Optional ByRef Ofst As Short = 0,
							  Optional ByRef FlgWcm As Boolean = False,
							  Optional ByRef FlgWbl As Boolean = False) As String()

		Dim rStr(-1) As String

		If Enc Is Nothing Then Enc = Encoding.Default
		Dim hStreamReader = New StreamReader(FileName, Enc)

		If 0 < Ofst Then
			For i = 0 To Ofst - 1
				hStreamReader.ReadLine()
			Next
		End If

		If FlgWcm OrElse FlgWbl Then

			While Not hStreamReader.EndOfStream
				Dim b = hStreamReader.ReadLine()

				If FlgWcm AndAlso Left(b, 2) = "//" Then
					Continue While
				End If

				If FlgWbl AndAlso b = "" Then
					Continue While
				End If

				MyArr.AddStr(rStr, b)
			End While

			hStreamReader.Close()

		Else
			' Splits only on CR LF, so "a" & vbCrLf & "b" & vbCrLf gives {"a", "b", ""}, and a
			' file using bare LF comes back as one element.
			rStr = Split(hStreamReader.ReadToEnd(), vbCrLf)
		End If

		hStreamReader.Close()

		Return rStr

	End Function

	''' <summary>
	''' Makes two passes over the Shift_JIS file: the first finds the widest row, the second fills
	''' ChartData(column, row). With rows "a,b" and "c,d,e", the result is sized (2, 1) and
	''' ChartData(2, 0) stays Nothing. An empty file returns Nothing.
	''' </summary>
	Public Function ReadCsvToArray(Optional FileName As String = "",
								   Optional Dlm As String = ",") _
	As String(,)

		Dim ChartData(,) As String = Nothing
		Dim DataCount As Integer
		Dim LineCount As Integer
		Dim MaxCount As Integer
		Dim Csv As TextFieldParser

		Csv = New TextFieldParser(FileName, Encoding.GetEncoding("Shift_JIS"))
		Csv.TextFieldType = FieldType.Delimited
		Csv.SetDelimiters(Dlm)
		' Quote characters are kept as ordinary text, so a quoted delimiter still splits the
		' field.
		Csv.HasFieldsEnclosedInQuotes = False

		'最大数をチェック
		Dim Cells() As String
		MaxCount = 0
		While Not Csv.EndOfData

			'区切られた文字を配列に格納
			Cells = Csv.ReadFields()

			'最大数を取得
			MaxCount = Math.Max(MaxCount, UBound(Cells) + 1)
		End While
		Csv.Close()

		LineCount = 0

		Csv = New TextFieldParser(FileName, Encoding.GetEncoding("Shift_JIS"))
		Csv.TextFieldType = FieldType.Delimited
		Csv.SetDelimiters(Dlm)
		Csv.HasFieldsEnclosedInQuotes = False

		Dim Data() As String
		While Not Csv.EndOfData

			'区切られた文字を配列に格納
			Data = Csv.ReadFields()

			' ReDim Preserve can only grow the last dimension, which is why rows are the second
			' index and the width is fixed by the first pass.
			ReDim Preserve ChartData(MaxCount - 1, LineCount)

			'配列の中の値を出力
			For DataCount = 0 To UBound(Data)
				ChartData(DataCount, LineCount) = Data(DataCount)
			Next

			LineCount += 1
		End While

		Csv.Close()
		Csv.Dispose()

		Return ChartData

	End Function

	''' <summary>
	''' FileMode.Create replaces any existing file, so the file holds exactly the bytes of b.
	''' </summary>
	Public Sub WriteBinary(FileName As String, ByRef b() As Byte)

		Dim oStream As New FileStream(FileName, FileMode.Create, FileAccess.Write)
		oStream.Write(b, 0, b.Length)
		oStream.Close()

	End Sub

	''' <summary>
	''' Overwrites the file, using code page 932 when no encoding is given.
	''' </summary>
	Public Sub WriteText(FileName As String,
						 Txt As String,
						 Optional Enc As Encoding = Nothing)

		If Enc Is Nothing Then Enc = Encoding.GetEncoding(932)
		My.Computer.FileSystem.WriteAllText(FileName, Txt, False, Enc)

	End Sub


	''' <summary>
	''' Writes Chart with rows on the second index, matching ReadCsvToArray. It returns True when
	''' written and False when opening or writing fails.
	''' </summary>
	Public Function WriteCsvFromArray(FileName As String,
									  Chart(,) As String,
									  Optional Dlm As String = ",") _
	As Boolean

		Dim i, j As Integer
		' The quoting works on a copy, so the caller's Chart keeps its text.
		Chart = CType(Chart.Clone(), String(,))
		For j = 0 To UBound(Chart, 2)
			For i = 0 To UBound(Chart, 1)
				' Quotes are doubled, then any cell holding a quote or the delimiter is wrapped,
				' e.g. He said "hi" becomes "He said ""hi""".
				Chart(i, j) = Replace(Chart(i, j), Chr(34), Chr(34) & Chr(34))
				If InStr(Chart(i, j), Chr(34)) <> 0 OrElse
			   InStr(Chart(i, j), Dlm) <> 0 Then
					Chart(i, j) = Chr(34) & Chart(i, j) & Chr(34)
				End If
			Next
		Next

		On Error GoTo LB_ERR
		Dim SW As New StreamWriter(FileName, False, Encoding.GetEncoding(932))
		' One row buffer sized to the first dimension is refilled for each row and joined with
		' Dlm.
		Dim Str(UBound(Chart, 1)) As String
		For j = 0 To UBound(Chart, 2)
			For i = 0 To UBound(Chart, 1)
				Str(i) = Chart(i, j)
			Next
			SW.WriteLine(Join(Str, Dlm))
		Next
		SW.Close()

		Return True

LB_ERR:
		If SW IsNot Nothing Then SW.Dispose()
		Return False

	End Function


	''' <summary>
	''' The Finally closes the stream even when Deserialize throws.
	''' </summary>
	Public Function LoadFromBinaryFile(ByVal FileName As String) As Object

		Dim Biry As New FileStream(FileName, FileMode.Open, FileAccess.Read)
		Dim f As BinaryFormatter = New BinaryFormatter
		Dim Obj As Object
		Try
			Obj = f.Deserialize(Biry)
		Finally
			Biry.Close()
		End Try

		Return Obj

	End Function

	''' <summary>
	''' A Nothing obj returns before the file is created, so no file is left behind.
	''' </summary>
	Public Sub SaveToBinaryFile(obj As Object, FileName As String)

		If obj Is Nothing Then Exit Sub
		Dim Biry As New FileStream(FileName, FileMode.Create, FileAccess.Write)
		Dim f As BinaryFormatter = New BinaryFormatter()
		f.Serialize(Biry, obj)
		Biry.Close()

	End Sub

	''' <summary>
	''' Reads an outline in which tab indentation gives depth. Each entry followed by a deeper line
	''' becomes a folder under RootFolder, and any other entry becomes a text file holding one
	''' placeholder line. Sibling names that collide get a circled-number suffix, and every entry
	''' after the first is prefixed with its running count.
	''' </summary>
	Public Sub MakeFolderAuto(ByRef FileName As String, ByRef RootFolder As String)

		Dim FilNew As Integer
		Dim FilOld As Integer

		Dim Flaver() As String
		Dim Oyaver() As String

		Dim Indent As Integer

		Dim Str As String
		Dim NextStr As String
		Dim Folder As String

		' The collision suffixes run in order through this string, one character each.
		Dim Symbol As String = "①②③④⑤⑥⑦⑧⑨⑩⑪⑫⑬⑭⑮⑯⑰⑱⑲⑳"

		Dim i As Integer
		Dim Nme As Integer

		FilOld = OpenRead(FileName, ENUM_FILE_TYPE.TEXT)
		' Passes RootFolder as a pattern, so only files in its parent matching its last path part
		' are removed, not the folder's contents.
		File_Delete(RootFolder)

		' Reading runs one line ahead so each entry can see the next line's indent. The file's
		' last line is therefore only ever lookahead, such as a closing END.
		NextStr = LineInput(FilOld)

		While Not EOF(FilOld)
			' The two comma-separated lists pair characters Windows forbids in names with
			' full-width forms, so outline text can become file names.
			Str = MyStr.Replaces(NextStr, "\,:,/,*,?,"",<,>,|", "￥,：,／,＊,？,"",＜,＞,｜", ",")

			NextStr = LineInput(FilOld)

			' Empty lines and lines starting with two full-width slashes, the form // takes after
			' the substitution, produce nothing.
			If Str = "" Then
			ElseIf Left(Str, 2) = "／／" Then
			Else
				Indent = Get_Indent(Str, vbTab)

				'==Indent Check
				Str = Get_Trim(Str)
				Str.Trim()
				' Shrinking to Indent discards deeper levels, so Join gives the path only down to
				' the current entry and deeper name lists restart under a new parent.
				ReDim Preserve Oyaver(Indent)
				ReDim Preserve Flaver(Indent)

				While 1
					' Loops while the name is already listed at this level. A name not ending in a
					' circled number gains ①, and one ending in ① moves to ②, so "Foo" becomes
					' "Foo①", then "Foo②".
					If MyArr.HaveText(Flaver(Indent), Str, ",", 0) <> -1 Then
						i = InStr(1, Symbol, Right(Str, 1))
						If i Then
							Str = Left(Str, Len(Str) - 1) &
							Mid(Symbol, i + 1, 1)
						Else
							Str &= "①"
						End If
					Else
						Exit While
					End If
				End While

				'==名前にナンバリングを追加
				Str = If(Nme, Trim(Nme) & " ", "") & Str
				' Nme is 0 only for the first entry, so the first gets no prefix and the next gets
				' "1 ".
				Oyaver(Indent) = Str

				'==Add
				Folder = RootFolder & "\" & Join(Oyaver, "\")
				Flaver(Indent) = MyArr.AddText(Flaver(Indent), Str, ",")

				'==次のインデントが下がる場合はFile書き込み
				If Get_Indent(NextStr, vbTab) <= Indent OrElse UCase(NextStr) = "END" Then
					' The next line is no deeper, or is END, so this entry has no children and is
					' written as a file at Folder.
					FilNew = OpenWrite(Folder, ENUM_FILE_TYPE.TEXT)
					PrintLine(FilNew, "ElementDummy..")
					FileClose(FilNew)
				Else
					MakeFolder(Folder)
				End If

				Nme += 1
			End If
		End While

		FileClose(FilOld)

	End Sub

	''' <summary>
	''' CreateDirectory also makes missing parent folders and does nothing for an existing one; any
	''' exception is swallowed.
	''' </summary>
	Public Sub MakeFolder(ByRef Folder As String)
		Try
			My.Computer.FileSystem.CreateDirectory(Folder)

			If TellMakeFolder Then
				MsgBox("「 " & Folder & " 」フォルダを作成しました。", vbOKOnly Or vbInformation)
			End If

		Catch ex As Exception

		End Try

	End Sub

	''' <summary>
	''' Folder must exist, or Directory.Delete throws. The loop polls until the directory is really
	''' gone before recreating it empty, pumping messages so the form stays responsive.
	''' </summary>
	Public Sub CleanFolder(ByRef Folder As String)

		System.IO.Directory.Delete(Folder, True)
		Do
			WaitTime(500, False, True)
			Application.DoEvents()
		Loop Until Not System.IO.Directory.Exists(Folder)
		MakeFolder(Folder)

	End Sub

	''' <summary>
	''' The API writes a null-terminated path into the 260-character buffer, and the text before the
	''' first null is returned. An empty Path gives "".
	''' </summary>
	Public Function GetShortFileName(ByVal Path As String) As String

		Dim Str As String

		Str = Space(MAX_PATH)
		If Path = "" Then
			GetShortFileName = ""
			Exit Function
		End If
		API.GetShortPathNameA(Path, Str, Len(Str))
		GetShortFileName = Left(Str, InStr(Str, Chr(0)) - 1)

	End Function

	''' <summary>
	''' Passes MyStr.Banishies the characters Windows forbids in file names, as a comma-separated
	''' list.
	''' </summary>
	Public Function GetRightFileName(ByVal FileName As String) As String
		Return MyStr.Banishies(FileName, "\,/,:,*,?,"",<,>,|,", ",")
	End Function

	''' <summary>
	''' FileVersion is Nothing when the file has no version resource.
	''' </summary>
	Public Function GetFileVersion(ByVal FileName As String) As String
		Return FileVersionInfo.GetVersionInfo(FileName).FileVersion
	End Function

	''' <summary>
	''' Appends Mes and a line break, by default to the log under DataPath; any write error is
	''' ignored.
	''' </summary>
	Public Sub LogAdd(Optional FileName As String = "", Optional Mes As String = "")

		If FileName = "" Then FileName = DataPath & "\ログ.Log"
		On Error Resume Next
		My.Computer.FileSystem.WriteAllText(FileName, Mes & vbCrLf, True)
		On Error GoTo 0
	End Sub

	Public Sub LogReset(Optional FileName As String = "")

		If FileName = "" Then FileName = DataPath & "\ログ.Log"
		Try
			If File.Exists(FileName) Then Kill(FileName)
		Catch ex As Exception
		End Try
	End Sub

	Public Sub LogDisp(Optional FileName As String = "")
		If FileName = "" Then FileName = DataPath & "\ログ.Log"
		LaunchApplication_by_File(FileName, "", True, ProcessWindowStyle.Normal, False)
	End Sub

	''' <summary>
	''' OpenWrite deletes any existing file first, so the result is a zero-length file.
	''' </summary>
	Public Sub MakeNullFile(ByRef FileName As String)
		Dim Fil As Integer
		Fil = OpenWrite(FileName, ENUM_FILE_TYPE.BINARY)
		FileClose(Fil)
	End Sub

	''' <summary>
	''' With FlgPath False, Folder is removed from each result along with one leading backslash,
	''' e.g. Folder "C:\d" and "C:\d\sub\x.txt" give "sub\x.txt".
	''' </summary>
	Public Function GetFileList(Folder As String,
								Optional ByRef Pattern As String = "*.*",
								Optional ByRef FlgSub As Boolean = False,
								Optional ByRef FlgPath As Boolean = True) _
	As String()

		Dim i As Integer
		Dim List = System.IO.Directory.GetFiles(Folder, Pattern, If(FlgSub, System.IO.SearchOption.AllDirectories, System.IO.SearchOption.TopDirectoryOnly))

		If Not FlgPath Then
			For i = 0 To UBound(List)
				List(i) = Replace(List(i), Folder, "")
				If List(i).Substring(0, 1) = "\" Then
					List(i) = List(i).Substring(1)
				End If
			Next
		End If

		Return List

	End Function

	''' <summary>
	''' Same as GetFileList but lists directories, and Pattern is required.
	''' </summary>
	Public Function GetFolderList(Folder As String, ByRef Pattern As String,
								  Optional ByRef FlgSub As Boolean = False,
								  Optional ByRef FlgPath As Boolean = True) _
	As String()

		Dim i As Integer
		Dim List = System.IO.Directory.GetDirectories(Folder, Pattern, If(FlgSub, System.IO.SearchOption.AllDirectories, System.IO.SearchOption.TopDirectoryOnly))

		If Not FlgPath Then
			For i = 0 To UBound(List)
				List(i) = Replace(List(i), Folder, "")
				If List(i).Substring(0, 1) = "\" Then
					List(i) = List(i).Substring(1)
				End If
			Next
		End If

		Return List

	End Function

	''' <summary>
	''' Returns the first entry naming an existing file, or "" when none does.
	''' </summary>
	Public Function GetFile1st(ByRef List() As String) As String

		Dim i As Integer

		For i = 0 To UBound(List)
			If File.Exists(List(i)) Then Return List(i)
		Next

		Return ""

	End Function

	Property File_Full As String
		Get
			File_Full = m_FileName
		End Get
		Set(ByVal Str As String)
			m_FileName = Str
		End Set
	End Property

	''' <summary>
	''' Stores a non-empty FileName into m_FileName, then cuts at the last backslash. For
	''' "C:\a\b.txt", the reversed text has "\" at 6, so Left(10 - 6) gives "C:\a"; a name with no
	''' backslash gives "".
	''' </summary>
	ReadOnly Property Path(Optional FileName As String = "") As String
		Get
			Dim i As Integer

			If FileName <> "" Then m_FileName = FileName

			i = InStr(1, StrReverse(m_FileName), "\", vbTextCompare)

			If i = 0 Then
				Path = ""
			Else
				Path = Left(m_FileName, Len(m_FileName) - i)
			End If

		End Get
	End Property


	''' <summary>
	''' Like Path without an argument, but falls back to the application's folder when m_FileName
	''' has no backslash.
	''' </summary>
	ReadOnly Property PathApp() As String
		Get

			Dim i = InStr(1, StrReverse(m_FileName), "\", vbTextCompare)

			If i = 0 Then
				Return My.Application.Info.DirectoryPath
			Else
				Return Left(m_FileName, Len(m_FileName) - i)
			End If

		End Get
	End Property


	Public Function Name(ByVal FileName As String) As String
		Return System.IO.Path.GetFileName(FileName)
	End Function

	''' <summary>
	''' Returns "" when GetFileNameWithoutExtension throws on the name.
	''' </summary>
	Public Function Base(ByVal FileName As String) As String

		Dim rStr As String

		Try
			rStr = System.IO.Path.GetFileNameWithoutExtension(FileName)
		Catch ex As Exception
			GoTo END_PROC
		End Try

		Return rStr

		'Error
END_PROC:
		Return ""

	End Function

	''' <summary>
	''' The leading dot is removed, so "a.txt" gives "txt" and a name without an extension gives "".
	''' </summary>
	Public Function Ext(Optional FileName As String = "") As String

		Dim Tmp As String

		Tmp = System.IO.Path.GetExtension(FileName)
		If Left(Tmp, 1) = "." Then
			Tmp = Right(Tmp, Len(Tmp) - 1)
		End If

		Return Tmp

	End Function

	''' <summary>
	''' "C:\d\a.txt" gives "C:\d\a".
	''' </summary>
	Public Function PathBase(ByVal FileName As String) As String
		Return System.IO.Path.GetDirectoryName(FileName) & "\" &
		System.IO.Path.GetFileNameWithoutExtension(FileName)
	End Function

	''' <summary>
	''' Same split as Path, including storing a non-empty FileName into m_FileName.
	''' </summary>
	ReadOnly Property ParentPath(Optional FileName As String = "") As String
		Get
			If FileName <> "" Then m_FileName = FileName

			If InStr(1, m_FileName, "\", vbBinaryCompare) = 0 Then
				ParentPath = ""
			Else
				ParentPath = Left(m_FileName, Len(m_FileName) - InStr(1, StrReverse(m_FileName), "\", vbBinaryCompare))
			End If
		End Get
	End Property

	''' <summary>
	''' Name of the folder holding m_FileName. For "C:\a\b.txt", Path() is "C:\a", the last
	''' backslash is at 3, and Mid from 4 gives "a".
	''' </summary>
	ReadOnly Property Parent() As String
		Get
			If InStr(1, m_FileName, "\", vbBinaryCompare) = 0 Then
				Parent = ""
			Else
				Parent = Mid(Path(), InStrRev(Path(), "\", -1, vbBinaryCompare) + 1)
			End If
		End Get
	End Property

	''' <summary>
	''' Same field File_SetForm sets; the shell operations take their owner handle from it.
	''' </summary>
	Property OwnerForm() As Form
		Get
			OwnerForm = m_OwnerForm
		End Get
		Set(ByVal Frm As Form)
			m_OwnerForm = Frm
		End Set
	End Property

End Module
