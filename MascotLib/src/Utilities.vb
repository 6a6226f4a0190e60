Imports Microsoft.Win32
Imports System
Imports System.Data
Imports System.IO
Imports System.Collections
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Management
Imports MascotDataAccess


''' <summary>
''' Holds process-wide state shared by the methods below: the event log used when a launched command
''' fails, the open lock-file writers, the connection settings and the cached share list.
''' </summary>
Public Module Utilities
	''' <summary>
	''' ExecCmd writes its failures here, so this must be assigned before any command that can fail
	''' is run through ExecCmd.
	''' </summary>
	Public g_Log As MascotLog = Nothing
	''' <summary>
	''' Used to build UNC prefixes such as two separators followed by the machine name, and the WMI
	''' scope path in GetLocalName.
	''' </summary>
	Private DirSepChar As String = System.IO.Path.DirectorySeparatorChar.ToString ' "\"
	''' <summary>
	''' NeedToExit stores the open writer here and never closes it, so the daemon lock file stays
	''' held for the life of the process.
	''' </summary>
	Private MascotDaemonLock As System.IO.StreamWriter
	Private MascotDaemonEngineLock As System.IO.StreamWriter
	''' <summary>
	''' CreatePidLockFile keeps this writer open so the per-process lock file cannot be deleted by
	''' IsMyPidLockFileUnique running in another process.
	''' </summary>
	Private PidFileLock As System.IO.StreamWriter
	Public g_bEventsToTable As Boolean = False
	Public g_bparametersFromFile As Boolean = True
	Public CopyEventLogToTable As Boolean = False
	Public InsightIntegration As Boolean = False

	Public Structure MASCOT_USERS

		Public user_name As String
		Public user_id As Short
		Public user_type As Short
		Public user_full_name As String
		Public user_email As String
	End Structure

	Public WebUserName As String
	Public WebPassword As String
	Public ProxyUserName As String
	Public ProxyPassword As String
	Public MascotUserName As String
	Public MascotPassword As String
	Public InetProxy As String
	Public InetTimeOut As Integer
	Public InetAccessType As Short
	Public InetProtocolMinor As Integer
	''' <summary>
	''' Caches the WMI share query from GetLocalName. It stays Nothing if the query fails, so the
	''' next call tries again.
	''' </summary>
	Public LocalShares As ManagementObjectCollection = Nothing


	''' <summary>
	''' Turns each character code into a number scaled by a fixed factor and by its 1-based
	''' position. For example, "A" (65) at position 1 gives about 52.66. Str puts a leading space
	''' before each positive number, which is what lets Decrypt split the result apart again.
	''' </summary>
	Public Function Encrypt(ByRef varPass As String) As String

		Dim sStr As String = ""
		Dim dNum As Double = 0
		Dim nCrypt As Short = 0
		' The position counter is a Short, so the input can be at most 32767 characters long.
		For nCrypt = 1 To Len(varPass)
			dNum = Asc(Mid(varPass, nCrypt, 1))
			sStr &= Str(dNum * 1.45 / 2.13 * 1.19 * nCrypt)
		Next
		Return sStr
	End Function

	''' <summary>
	''' Reverses Encrypt: it splits on spaces and divides each number by the same factor and
	''' position to recover the character code. Empty or null input returns an empty string.
	''' </summary>
	Public Function Decrypt(ByRef varEncrypt As String) As String

		Dim nCrypt As Short

		' Complimentary De-crypt routine to 'Encrypt'
		' function used in setting up user process
		' and db access for protein database etc.

		Dim dNum As Double
		Dim sStr As String = ""
		If Not String.IsNullOrEmpty(varEncrypt) Then
			' Trim removes the leading space that Str put before the first number, so element 0 is
			' the first character.
			Dim sArray As String() = Split(Trim(varEncrypt)) ' split by space
			For nCrypt = 0 To UBound(sArray)
				dNum = Val(Trim(sArray(nCrypt)))
				dNum = dNum / 1.45 * 2.13 / 1.19 / (nCrypt + 1)
				' The Double is converted to an integer character code, so small rounding error
				' from the decimal text is absorbed; 52.6556 at index 0 gives 65, which is "A".
				sStr &= ChrW(dNum)
			Next
		End If
		Return sStr
	End Function

	''' <summary>
	''' Returns the fallback only when the string is Nothing; an empty string is returned as it is.
	''' </summary>
	Public Function GetFieldOrDefault(ByVal value As String, ByVal _default As String) As String
		If (value IsNot Nothing) Then
			Return value
		Else
			Return _default
		End If
	End Function

	''' <summary>
	''' The nullable overloads below all return the stored value when present and the fallback
	''' otherwise, for reading optional fields.
	''' </summary>
	Public Function GetFieldOrDefault(ByVal value As Short?, ByVal _default As Short) As Short
		If value.HasValue Then
			Return value.Value
		Else
			Return _default
		End If
	End Function

	Public Function GetFieldOrDefault(ByVal value As Integer?, ByVal _default As Integer) As Integer
		If value.HasValue Then
			Return value.Value
		Else
			Return _default
		End If
	End Function

	Public Function GetFieldOrDefault(ByVal value As Boolean?, ByVal _default As Boolean) As Boolean
		If value.HasValue Then
			Return value.Value
		Else
			Return _default
		End If
	End Function

	Public Function GetFieldOrDefault(ByVal value As Date?, ByVal _default As Date) As Date
		If value.HasValue Then
			Return value.Value
		Else
			Return _default
		End If
	End Function

	Public Function GetFieldOrDefault(ByVal value As Single?, ByVal _default As Single) As Single
		If value.HasValue Then
			Return value.Value
		Else
			Return _default
		End If
	End Function

	Public Function GetFieldOrDefault(ByVal value As Double?, ByVal _default As Double) As Double
		If value.HasValue Then
			Return value.Value
		Else
			Return _default
		End If
	End Function

	''' <summary>
	''' Asks the server for its XML status page and treats it as alive only if the request succeeds
	''' and the reply shows neither error code 327 nor the memory-map failure text. The base URL
	''' must end with the separator that get_params.pl is appended after.
	''' </summary>
	Public Function IsServerAlive(ByRef sURL As String) As Boolean
		Dim bRes As Boolean = False

		Try
			Dim Document As String
			If GetHttpDocWrapper(sURL & "get_params.pl?Show=MS_STATUSXML", False, Document) = False Then
				Exit Try
			Else
				' The text is lowered before the search, so the check ignores case in the reply.
				If InStr(LCase(Document), "<msst:errorcode>327</msst:errorcode>") > 0 _
				   Or InStr(LCase(Document), "fatal error: failed to initialise the memory map") > 0 Then
					Exit Try
				End If
			End If
			bRes = True

		Catch ex As Exception
			' Any failure, including a network exception, leaves bRes False.
			Exit Try
		End Try
		Return bRes
	End Function


	' a wrapper around GetHttpDoc, to avoid having to allocate and release an http request 
	' object. If we can dispense with all the silent handling stuff then there is no 
	' benefit to this.

	Public Function GetHttpDocWrapper(ByRef sURL As String, ByRef bSilent As Boolean, ByRef sDocument As String) As Boolean
		Dim hr As New HttpRequestResponse("", sURL)
		Return hr.SendRequest(sDocument)
	End Function

#Region "Directory Size Utilities"
	''' <summary>
	''' Adds up the byte lengths of all files, recursing into child folders. A folder that cannot be
	''' listed throws out of the whole call.
	''' </summary>
	Public Function GetFolderSize(ByVal DirPath As String, _
								  Optional ByVal IncludeSubFolders As Boolean = True) As Long

		Dim dCnt As Long
		Dim diTarget As New DirectoryInfo(DirPath)
		Dim fiFile As FileInfo
		Dim diChildDir As DirectoryInfo

		For Each fiFile In diTarget.GetFiles()
			dCnt += fiFile.Length
		Next
		If IncludeSubFolders Then
			For Each diChildDir In diTarget.GetDirectories()
				' The recursive call relies on the default True, which matches the flag because
				' this branch runs only when it is set.
				dCnt += GetFolderSize(diChildDir.FullName)
			Next
		End If
		Return dCnt

	End Function
#End Region

	''' <summary>
	''' Executes the given application (and waits for completion if necessary), 
	''' and returns the exit code.
	''' </summary>
	''' <param name="CmdLine">the application to run.</param>
	''' <param name="Args">the application arguments</param>
	''' <param name="WaitForFinish">true if we are waiting for it to complete</param>
	''' <param name="WindowType">the window style to use for the new process</param>
	''' <returns>the application exit code, or 1 if the process was started and 
	''' WaitForFinish is false</returns>
	Public Function _ExecCmd(ByRef CmdLine As String, _
							 ByRef Args As String, _
							 ByRef WaitForFinish As Boolean, _
							 ByRef WindowType As ProcessWindowStyle) As Integer
		Try
			Dim nExitCode As Integer = 0

			Dim psiCmd As New ProcessStartInfo(CmdLine)
			psiCmd.WindowStyle = WindowType
			If Not String.IsNullOrEmpty(Args) Then
				psiCmd.Arguments = Args
			End If
			' Process.Start can return Nothing when no new process is started; the exit code then
			' stays 0 and the wait is skipped.
			Dim pProc As Process = Process.Start(psiCmd)
			If Not (pProc Is Nothing) Then
				nExitCode = 1
			End If
			If WaitForFinish AndAlso pProc IsNot Nothing Then
				pProc.WaitForExit()
				nExitCode = pProc.ExitCode
			End If
			Return nExitCode
		Catch ex As Exception
			Dim sMsg As String = String.Format("(MDS1026) : {0}", ex.Message)
			Throw New MascotException(MascotLog.eEventLevel.eError, 0, "", "", sMsg)
		End Try
	End Function

	''' <summary>
	''' Runs _ExecCmd; a command that cannot be started is logged and gives exit code -1.
	''' </summary>
	Public Function ExecCmd(ByRef CmdLine As String, _
							ByRef Args As String, _
							ByRef WaitForFinish As Boolean, _
							ByRef WindowType As ProcessWindowStyle) As Integer
		Try
			' Only MascotException is caught, so -1 means the start or wait failed inside
			' _ExecCmd; other values are the ones _ExecCmd returned.
			Return _ExecCmd(CmdLine, Args, WaitForFinish, WindowType)
		Catch ex As MascotException
			g_Log.AddEvent(ex.Category, 0, " ", " ", ex.Message, False)
			Return -1
		End Try
	End Function

	''' <summary>
	''' Converts a tolerance to an absolute width in mass units, always positive. For 10 PPM at mass
	''' 1500 it gives 0.015, for 0.1 % at 1500 it gives 1.5, and for 5 MMU it gives 0.005 regardless
	''' of mass. Any other unit text returns the tolerance unchanged. The unit comparison is exact
	''' and case-sensitive.
	''' </summary>
	Public Function _tolVal(ByRef tolerance As Single, ByRef unit As String, ByRef mass As Single)
		Try
			If (unit = "PPM") Then
				Return Math.Abs(tolerance) * mass / 1000000
			ElseIf unit = "%" Then
				Return Math.Abs(tolerance) * mass / 100
			ElseIf unit = "MMU" Then
				Return Math.Abs(tolerance) / 1000
			Else
				Return Math.Abs(tolerance)
			End If
		Catch ex As Exception
			Dim sMsg As String = String.Format("(MDS1055) : {0}", ex.Message)
			Throw New MascotException(MascotLog.eEventLevel.eError, 0, " ", " ", sMsg)
		End Try
	End Function

	''' <summary>
	''' Runs a program directly and returns its captured text: stdout, stderr, or stdout followed by
	''' stderr. At least one stream must be chosen; otherwise it throws before anything is started.
	''' </summary>
	Public Function GetCommandOutput(ByVal sCommandLine As String, ByVal sArgs As String, _
				   Optional ByVal bStdOut As Boolean = True, _
				   Optional ByVal bStdErr As Boolean = False, _
				   Optional ByVal bOEMConvert As Boolean = True) As String

		If Not (bStdOut) And Not (bStdErr) Then
			Throw New System.ApplicationException("StdOut and StdErr both false")
		End If
		Dim theProcess As New Process
		Dim sOutput As String = String.Empty
		' starts a new process (no shell or cmd.exe is used)
		Try
			' Redirection requires UseShellExecute to be False.
			theProcess.StartInfo.UseShellExecute = False
			theProcess.StartInfo.RedirectStandardOutput = bStdOut
			theProcess.StartInfo.RedirectStandardError = bStdErr
			theProcess.StartInfo.FileName = sCommandLine
			theProcess.StartInfo.Arguments = sArgs
			theProcess.Start()
		Catch ex As Exception
			Dim sMsg As String = String.Format("(MDS1054) : {0}", ex.Message)
			Throw New MascotException(MascotLog.eEventLevel.eError, 0, " ", " ", sMsg)
		End Try
		' reading output here avoids deadlock condition; stderr is read alongside stdout, so
		' neither pipe fills while the other is read to its end.
		Dim tStdErr As Task(Of String) = Nothing
		If bStdErr Then
			' The asynchronous stderr read starts before the blocking stdout read, so a child that
			' writes a lot to stderr cannot stall while stdout is read to its end.
			tStdErr = theProcess.StandardError.ReadToEndAsync()
		End If
		If bStdOut Then
			sOutput = theProcess.StandardOutput.ReadToEnd()
		End If
		If bStdErr Then
			sOutput += tStdErr.Result
		End If

		' Waiting happens only after both streams are fully read; waiting first could block on a
		' child stuck writing to a full pipe.
		theProcess.WaitForExit()
		theProcess.Dispose()

		Return sOutput
	End Function

	''' <summary>
	''' remove the while structure (calling data on every exception) from 
	''' all methods in the parser
	''' </summary>
	Public Sub _TryToUpdate(ByVal Table As IDaemonDataSource)
		' These helpers pass straight through to the data source, so any exception from Update or
		' AddNew reaches the caller.
		Table.Update()
	End Sub

	Public Sub _TryToUpdateRow(ByVal Table As IDaemonDataSource, ByVal Row As DaemonDataRecord)
		Table.Update(Row)
	End Sub

	Public Function _TryToAddNew(ByVal table As IDaemonDataSource, ByVal record As DaemonDataRecord) As Integer
		Return table.AddNew(record)
	End Function

	''' <summary>
	''' Writes into a ByRef variable and also returns the value, so an assignment can sit inside an
	''' expression such as a loop test on a line just read.
	''' </summary>
	Public Function Assign(Of T)(ByRef self As T, ByVal Val As T) As T
		self = Val
		Return Val
	End Function


	' find the local name for a path. 
	' if not part of a shared mounted drive, then just return the fodlder path
	Public Function GetLocalName(ByVal FolderPath As String) As String

		If Left(FolderPath, 2) <> DirSepChar & DirSepChar Then
			Return FolderPath
		Else
			Dim NetName = DirSepChar & DirSepChar & Environment.MachineName
			' The host comparison ignores case through UCase.
			If UCase(Left(FolderPath, Len(NetName))) <> UCase(NetName) Then
				Return FolderPath
			End If
		End If


		If LocalShares Is Nothing Then
			Try
				Dim theScope As New ManagementScope(DirSepChar & DirSepChar & "." & DirSepChar & "root" & DirSepChar & "cimv2")
				' Type 0 limits the query to disk-drive shares.
				Dim theSearcher As New System.Management.ManagementObjectSearcher("select Name, Path, Type from win32_share WHERE Type='0'")
				theSearcher.Scope = theScope
				theScope.Connect()

				LocalShares = theSearcher.Get()
			Catch ex As Exception
				Return FolderPath
			End Try

		End If

		Try
			For Each item As System.Management.ManagementObject In LocalShares
				Dim NetName As String = DirSepChar & DirSepChar &
						Environment.MachineName & DirSepChar & item("Name")
				If UCase(Left(FolderPath, Len(NetName))) = UCase(NetName) Then
					' When the share path already ends in a separator, one extra character is
					' dropped from the remainder. For share path D:\ and remainder \x, this gives
					' D:\x rather than D:\\x.
					If Right(item("Path"), 1) <> DirSepChar Then
						Return item("Path") & Right(FolderPath, Len(FolderPath) - Len(NetName))
					Else
						Return item("Path") & Right(FolderPath, Len(FolderPath) - Len(NetName) - 1)
					End If
				End If
			Next
		Catch ex As Exception
			Return FolderPath
		End Try

		Return FolderPath
	End Function

	' called during service startup
	Public Function CreatePidLockFile(ByVal pID As Integer) As Boolean
		Dim sAppData As String = ""
		Using globalPref As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", False)
			Try
				sAppData = CStr(globalPref.GetValue("AppDataPath"))
			Catch ex As Exception
				' If the folder setting cannot be read, the method reports success and leaves
				' exclusion to the lock taken in NeedToExit.
				Return True ' the open of the global lock file will fix the problem 
			End Try
		End Using


		Try
			PidFileLock = New StreamWriter(Path.Combine(sAppData, _
													"MascotDaemonPid_" & pID.ToString & ".lck"))
			PidFileLock.WriteLine(pID.ToString)
			PidFileLock.Flush()
		Catch ex As Exception
			PidFileLock = Nothing
			Return False
		End Try
		' we leave it open by intention
		Return True
	End Function


	''' <summary>
	''' Meant to run after CreatePidLockFile. It deletes every other per-process lock file in the
	''' folder. A file still held open by a running process cannot be deleted on Windows, so the
	''' exception path returns False when another instance is alive.
	''' </summary>
	Public Function IsMyPidLockFileUnique(ByVal pID As Integer) As Boolean
		Dim sAppData As String = ""
		Using globalPref As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", False)
			Try
				sAppData = CStr(globalPref.GetValue("AppDataPath"))
			Catch ex As Exception
				Return True ' the open of the global lock file will fix the problem 
			End Try
		End Using


		Try
			For Each fName As String In Directory.GetFiles(sAppData, "MascotDaemonPid_*.lck")
				If fName <> Path.Combine(sAppData, _
										"MascotDaemonPid_" & pID.ToString & ".lck") Then
					File.Delete(fName)
				End If
			Next
		Catch ex As Exception
			Return False
		End Try

		Return True
	End Function

	''' <summary>
	''' Returns False when this process holds, or has just taken, the lock file for sExe, and True
	''' when it should exit because another process holds it. The successful writer is kept in the
	''' matching module field.
	''' </summary>
	Public Function NeedToExit(ByVal sExe As String, ByVal pID As Integer) As Boolean
		Dim sAppData As String = ""
		Using globalPref As New PreferenceStore(PreferenceStore.eArea.eGlobal, "Preferences", False)
			Try
				sAppData = CStr(globalPref.GetValue("AppDataPath"))
			Catch ex As Exception
				Return True ' the open of the global lock file will fix the problem
			End Try
		End Using

		Dim Lock As Object = Nothing
		Dim sLockName As String = ""
		Select Case sExe
			Case "MascotDaemon"
				Lock = MascotDaemonLock
				sLockName = "MascotDaemon.lck"
			Case "MascotDaemonEngine"
				Lock = MascotDaemonEngineLock
				sLockName = "MascotDaemonEngine.lck"
		End Select
		' A lock field that is already set means this process owns the file already, so it carries
		' on.
		If File.Exists(Path.Combine(sAppData, sLockName)) And Not IsNothing(Lock) Then
			' if this lock is already required and the file is available then 
			' there must be another process capable of getting it
			Return False
		ElseIf File.Exists(Path.Combine(sAppData, sLockName)) Then
			' try to get it
			Try
				' Opening for read fails while another process has the file open for writing with
				' read-only sharing, and that failure means exit.
				Dim LockReader As StreamReader = New StreamReader(Path.Combine(sAppData, sLockName))
				LockReader.Close()
				' ok get it now
			Catch ex As Exception
				Return True
			End Try
		End If
		' now we can get it
		Try
			' The region lock keeps a second process out where sharing modes are not enforced between
			' processes (Mono on Linux); the file is emptied only once it is held.
			Dim LockStream As New FileStream(Path.Combine(sAppData, sLockName), FileMode.OpenOrCreate, FileAccess.Write, FileShare.Read)
			' Locks the first byte before truncating, so a second process cannot empty a file
			' whose lock it does not hold.
			LockStream.Lock(0, 1)
			LockStream.SetLength(0)
			Lock = New StreamWriter(LockStream)
			Lock.WriteLine(pID.ToString)
			Lock.Flush()
			Select Case sExe
				Case "MascotDaemon"
					MascotDaemonLock = Lock
				Case "MascotDaemonEngine"
					MascotDaemonEngineLock = Lock
			End Select
			' we leave it open by intention
			Return False
		Catch ex As Exception
			' we lost the race, 
			Return True
		End Try
	End Function

End Module

''' <summary>
''' Loads the data-import utility configuration, checks it against the schema, and gives access to
''' each utility element by its name attribute through XPath with the ddiu prefix. Changes stay in
''' memory until SaveToFile.
''' </summary>
Public Class UtilXmlAccess


	' Note Namespace info for this doc is held in the daemon_di_utils_1.xsd file 
	' with the namespace changhed after import

	' private vars
	Private m_UtilXmlDoc As New System.Xml.XmlDocument
	''' <summary>
	''' Built from the document's name table so the ddiu prefix registered in the constructor
	''' resolves in every query.
	''' </summary>
	Private m_NsMgr As System.Xml.XmlNamespaceManager =
		New System.Xml.XmlNamespaceManager(m_UtilXmlDoc.NameTable)

	' constructor and supporting methods

	Public Sub New(ByVal xml As String, ByVal xsd As String)

		Try
			m_UtilXmlDoc.Load(xml)

			m_UtilXmlDoc.Schemas.Add("http://www.quasanix.com/xmlns/schema/daemon_di_utils_1", xsd)

			' Any validation event causes ValidationEventHandler to throw. The catch below then
			' replaces every failure, whether loading, schema or validation, with one
			' ApplicationException.
			m_UtilXmlDoc.Validate(AddressOf ValidationEventHandler)

			m_NsMgr.AddNamespace("ddiu", "http://www.quasanix.com/xmlns/schema/daemon_di_utils_1")

		Catch ex As Exception
			Throw New ApplicationException(
				"Failed to open daemon_di_utils.xml. Unable to continue without " _
				& "configuration information for data import utilities.")
		End Try

	End Sub

	Public Function GetNameSpace() As System.Xml.XmlNamespaceManager
		Return m_NsMgr
	End Function

	''' <summary>
	''' Each utility element must carry a name attribute; otherwise GetNamedItem returns Nothing and
	''' the loop throws.
	''' </summary>
	Public ReadOnly Property UtilityNames() As System.Collections.Generic.List(Of String)
		Get
			Dim result As New System.Collections.Generic.List(Of String)
			Dim nl As System.Xml.XmlNodeList = _
				m_UtilXmlDoc.SelectNodes("//ddiu:utility", m_NsMgr)
			Dim CurNode As System.Xml.XmlNode
			For Each CurNode In nl
				result.Add(CurNode.Attributes.GetNamedItem("name").Value)
			Next
			Return result
		End Get
	End Property

	Public ReadOnly Property UtilityNodeList() As System.Xml.XmlNodeList
		Get
			Return m_UtilXmlDoc.SelectNodes("//ddiu:utility", m_NsMgr)
		End Get
	End Property

	''' <summary>
	''' The name is placed inside single quotes in the XPath, so a name containing an apostrophe
	''' breaks the expression. An unknown name returns Nothing.
	''' </summary>
	Public Function GetUtilityNode(ByVal name As String) As System.Xml.XmlNode
		Return m_UtilXmlDoc.SelectSingleNode(
			String.Format("//ddiu:utility[@name='{0}']", name), m_NsMgr)
	End Function

	Public Sub SetUtilityNode(ByVal name As String, ByVal NewNode As System.Xml.XmlNode)

		Dim oldUtility As System.Xml.XmlNode = m_UtilXmlDoc.SelectSingleNode(
			String.Format("//ddiu:utility[@name='{0}']", name), m_NsMgr)

		' ReplaceChild throws unless NewNode belongs to this document and the old utility is a
		' direct child of the root element.
		m_UtilXmlDoc.DocumentElement.ReplaceChild(NewNode, oldUtility)

	End Sub

	Public Function GetUtilityOuterXML(ByVal name As String) As String
		Dim ThisUtility As System.Xml.XmlNode = m_UtilXmlDoc.SelectSingleNode(
			String.Format("//ddiu:utility[@name='{0}']", name), m_NsMgr)
		' An unknown name yields Nothing here, and reading OuterXml from it throws.
		Return ThisUtility.OuterXml
	End Function

	Public Sub SetUtilityOuterXML(ByVal name As String, ByVal NewXML As String)
		Dim oldUtility As System.Xml.XmlNode = m_UtilXmlDoc.SelectSingleNode(
			String.Format("//ddiu:utility[@name='{0}']", name), m_NsMgr)
		Dim tmpDoc As New System.Xml.XmlDocument
		tmpDoc.LoadXml(NewXML)
		' The deep import makes a copy owned by this document, which ReplaceChild requires.
		Dim tmpNode As System.Xml.XmlNode = m_UtilXmlDoc.ImportNode(tmpDoc.DocumentElement, True)
		m_UtilXmlDoc.DocumentElement.ReplaceChild(tmpNode, oldUtility)
	End Sub

	''' <summary>
	''' Reads return an empty string when the utility or element is missing, and writes to a missing
	''' element are silently ignored; exe_name and description below follow the same rules.
	''' </summary>
	Default Public Property [default_exe_dir](ByVal name As String) As String
		Get
			Dim DefDirNode As System.Xml.XmlNode = m_UtilXmlDoc.SelectSingleNode(
				String.Format("//ddiu:utility[@name='{0}']/ddiu:default_exe_dir", name), m_NsMgr)
			If IsNothing(DefDirNode) Then
				Return ""
			Else
				Return DefDirNode.InnerText
			End If
		End Get
		Set(ByVal value As String)
			Dim DefDirNode As System.Xml.XmlNode = m_UtilXmlDoc.SelectSingleNode(
				String.Format("//ddiu:utility[@name='{0}']/ddiu:default_exe_dir", name), m_NsMgr)
			If Not IsNothing(DefDirNode) Then
				m_UtilXmlDoc.SelectSingleNode(
					String.Format("//ddiu:utility[@name='{0}']/ddiu:default_exe_dir", name), m_NsMgr).InnerText = value
			End If
		End Set
	End Property

	Public Property [exe_name](ByVal name As String) As String
		Get
			Dim ExeNameNode As System.Xml.XmlNode = m_UtilXmlDoc.SelectSingleNode(
				String.Format("//ddiu:utility[@name='{0}']/ddiu:exe_name", name), m_NsMgr)
			If IsNothing(ExeNameNode) Then
				Return ""
			Else
				Return ExeNameNode.InnerText
			End If
		End Get
		Set(ByVal value As String)
			Dim ExeNameNode As System.Xml.XmlNode = m_UtilXmlDoc.SelectSingleNode(
				String.Format("//ddiu:utility[@name='{0}']/ddiu:exe_name", name), m_NsMgr)
			If Not IsNothing(ExeNameNode) Then
				m_UtilXmlDoc.SelectSingleNode(
					String.Format("//ddiu:utility[@name='{0}']/ddiu:exe_name", name), m_NsMgr).InnerText = value
			End If
		End Set
	End Property

	Public Property [description](ByVal name As String) As String
		Get
			Dim DescriptionNode As System.Xml.XmlNode = m_UtilXmlDoc.SelectSingleNode(
				String.Format("//ddiu:utility[@name='{0}']/ddiu:description", name), m_NsMgr)
			If IsNothing(DescriptionNode) Then
				Return ""
			Else
				Return DescriptionNode.InnerText
			End If
		End Get
		Set(ByVal value As String)
			Dim DescriptionNode As System.Xml.XmlNode = m_UtilXmlDoc.SelectSingleNode(
				String.Format("//ddiu:utility[@name='{0}']/ddiu:description", name), m_NsMgr)
			If Not IsNothing(DescriptionNode) Then
				m_UtilXmlDoc.SelectSingleNode(
					String.Format("//ddiu:utility[@name='{0}']/ddiu:description", name), m_NsMgr).InnerText = value
			End If
		End Set
	End Property

	''' <summary>
	''' Returns the format text directly if one is given. Otherwise it takes the named argument,
	''' reads its value and returns the text of the enum item with that value. For example, argument
	''' -f with value 2 and an item valued 2 reading mgf returns mgf. Any missing link gives an
	''' empty string.
	''' </summary>
	Public ReadOnly Property [GetFormat](ByVal name As String) As String
		Get
			Dim FormatNode As System.Xml.XmlNode = m_UtilXmlDoc.SelectSingleNode(
				String.Format("//ddiu:utility[@name='{0}']/ddiu:output_format/ddiu:format", name), m_NsMgr)
			If IsNothing(FormatNode) Then
				FormatNode = m_UtilXmlDoc.SelectSingleNode(
						String.Format("//ddiu:utility[@name='{0}']/ddiu:output_format/ddiu:argument", name), m_NsMgr)
				If IsNothing(FormatNode) Then
					Return ""
				Else
					Dim NodeVal As System.Xml.XmlNode = m_UtilXmlDoc.SelectSingleNode(String.Format(
						"//ddiu:utility[@name='{0}']/ddiu:argument[@arg='{1}']/ddiu:value", name, FormatNode.InnerText), m_NsMgr)
					If IsNothing(NodeVal) Then
						Return ""
					Else
						Dim enums As System.Xml.XmlNodeList = m_UtilXmlDoc.SelectNodes(String.Format(
							"//ddiu:utility[@name='{0}']/ddiu:argument[@arg='{1}']/ddiu:enum/ddiu:item",
							name, FormatNode.InnerText), m_NsMgr)
						For Each xn As System.Xml.XmlNode In enums
							If xn.Attributes.GetNamedItem("value").Value = NodeVal.InnerText Then
								Return xn.InnerText
							End If
						Next
						Return ""
					End If
				End If
			Else
				Return FormatNode.InnerText
			End If
		End Get

	End Property


	''' <summary>
	''' Writes the whole in-memory document, including any changes made through the setters;
	''' failures are rethrown with a fixed message.
	''' </summary>
	Public Sub SaveToFile(ByVal daemon_di_utils As String)
		Try
			m_UtilXmlDoc.Save(daemon_di_utils)
		Catch ex As Exception
			Throw New ApplicationException(
				"Unable to save daemon_di_utils.xml (configuration information for data import utilities).")
		End Try
	End Sub

	''' <summary>
	''' Throws on every event, warnings included, so the constructor rejects any document that
	''' raises one.
	''' </summary>
	Private Sub ValidationEventHandler(ByVal sender As Object, ByVal e As EventArgs)

		Throw New ApplicationException(
			"Failed to validate daemon_di_utils.xml. Unable to continue without " _
			& "configuration information for data import utilities.")

	End Sub

End Class


' This interface makes the simlifying assertions (which may not always hold true):
' 1. only a single primary key field is required to identify a single row.
' 2. any update involves only a single row.
' 3. there are no events that might require an row to be fetched after the initial fetch.
Public Interface IDaemonDataSource

	ReadOnly Property Source() As String
	ReadOnly Property Dirty() As Boolean

	Function Reload() As Integer
	''' <summary>
	''' _TryToUpdate uses this form; _TryToUpdateRow and _TryToAddNew use the record forms below.
	''' </summary>
	Overloads Sub Update()
	Overloads Sub Update(ByVal record As DaemonDataRecord)
	Overloads Function AddNew(ByVal record As DaemonDataRecord) As Integer
	Overloads Sub Delete(ByVal record As DaemonDataRecord)
	Property SortString() As String
	Property ClauseString() As String
End Interface


' inter-communication interface used by the DB-proxy remoting functionality
Public Interface IInterCommunication
	''' <summary>
	''' Implementers report whether they run as a service and answer liveness checks from the
	''' remoting side.
	''' </summary>
	ReadOnly Property RunningAsService() As Boolean
	Sub StopService()
	Function IsAlive() As Boolean
End Interface
