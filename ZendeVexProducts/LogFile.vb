' Keeps an XML log file in the executing assembly's directory, with the newest entry first. Each
' shared method builds a new LogFile, and the constructor computes the path and then loads the
' file or creates it with a root element. Every call therefore reads the file from disk, and
' adding an entry saves it straight back. The shared methods swallow their errors so logging does
' not throw to the caller, although ViewLogInBrowser builds its LogFile outside its Try.
Imports System
Imports System.IO
Imports System.Xml

Public Class LogFile
	Private Const _rootNodeName As String = "Log"
	Private Const _sLogFileName As String = "NetDocAD_Log.xml"

	Private _sLogFileFullName As String
	Private _xmlDoc As XmlDocument

	''' <summary>
	''' Order matters here: the path must be set before _getOrMakeDoc, which loads or creates the
	''' file at that path.
	''' </summary>
	Private Sub New()
		_sLogFileFullName = _getLogFileFullName()
		_getOrMakeDoc()
	End Sub

	''' <summary>
	''' Records a message with class Error. Any failure is silently dropped, including a log file
	''' that cannot be parsed and so throws while it is loaded in the constructor.
	''' </summary>
	Public Shared Sub AddError(ByVal message As String, _
								Optional ByVal procName As String = Nothing, _
								Optional ByVal extraInfo As String = Nothing)
		Try
			Dim lf As LogFile
			lf = New LogFile()
			lf._addItem(message, procName, extraInfo, "Error")
		Catch ex As Exception
		End Try
	End Sub

	Public Shared Sub AddInfo(ByVal message As String, _
							Optional ByVal procName As String = Nothing, _
							Optional ByVal extraInfo As String = Nothing)
		Try
			Dim lf As LogFile
			lf = New LogFile()
			lf._addItem(message, procName, extraInfo, "Info")
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Returns the whole document as one string, or Nothing when the file cannot be loaded or
	''' created.
	''' </summary>
	Public Shared Function GetLogFileText() As String
		Try
			Dim lf As LogFile
			lf = New LogFile()
			lf._xmlDoc.PreserveWhitespace = False
			Return lf._xmlDoc.InnerXml
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Constructing the LogFile recreates a missing file first, so deleting a log that did not
	''' exist creates it and then deletes it.
	''' </summary>
	Public Shared Sub DeleteLogFile()
		Try
			Dim lf As LogFile
			lf = New LogFile()
			If System.IO.File.Exists(lf._sLogFileFullName) Then
				System.IO.File.Delete(lf._sLogFileFullName)
			End If
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Removes every entry but keeps the root element and its attributes. Children are removed from
	''' the last index down because removing from the front would shift the later indexes.
	''' </summary>
	Public Shared Sub PurgeLogFile()
		Try
			Dim lf As LogFile
			lf = New LogFile()
			Dim rootNode As System.Xml.XmlElement
			rootNode = lf._xmlDoc.DocumentElement

			Dim index As Integer
			For index = rootNode.ChildNodes.Count - 1 To 0 Step -1
				rootNode.RemoveChild(rootNode.ChildNodes(index))
			Next index

			lf._xmlDoc.Save(lf._sLogFileFullName)
		Catch ex As Exception
		End Try
	End Sub

	Public Shared Sub ViewLogInBrowser()
		Dim lf As New LogFile()
		Try
			' Opens the log with whatever program the shell associates with its file type.
			System.Diagnostics.Process.Start(lf._sLogFileFullName)
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Builds one Message element with seven children and inserts it first under the root, so the
	''' newest entry leads. The file is saved after every entry.
	''' </summary>
	Private Sub _addItem(ByVal message As String, _
							Optional ByVal procName As String = Nothing, _
							Optional ByVal extraInfo As String = Nothing, _
							Optional ByVal itemClass As String = "Other")
		' The log file could be damaged beyond repair.
		' The program must run correctly in any weird situation,
		' so we recreate the log file if it becomes damaged.
		If _xmlDoc Is Nothing Then
			' Reached only when no document is held; a file that fails to load has already thrown
			' in the constructor.
			_createLogFile()
		End If

		' Upper case ensures that these will all sort
		' together in Vista's explorer window.  Unlike XP's window,
		' Vista's explorer window sorts upper-case items before lowercase.
		Dim messageNode As System.Xml.XmlElement = _xmlDoc.CreateElement("Message")
		Dim classNode As System.Xml.XmlElement = _xmlDoc.CreateElement("Class")
		Dim dt As System.Xml.XmlElement = _xmlDoc.CreateElement("Date")
		Dim tm As System.Xml.XmlElement = _xmlDoc.CreateElement("Time")
		Dim errorNode As System.Xml.XmlElement = _xmlDoc.CreateElement("Error")
		Dim procNameNode As System.Xml.XmlElement = _xmlDoc.CreateElement("AtProc")
		Dim extraInfoNode As System.Xml.XmlElement = _xmlDoc.CreateElement("Info")

		Dim dtCombined As System.Xml.XmlElement = _xmlDoc.CreateElement("Date-Time")

		Dim rightNow As DateTime
		rightNow = Now()
		dt.InnerText = rightNow.ToShortDateString()
		tm.InnerText = rightNow.ToShortTimeString()
		' Date-Time uses a fixed, sortable 24-hour format, unlike the Date and Time children,
		' which follow the current culture.
		dtCombined.InnerText = rightNow.ToString("yyyy.MM.dd-HH:mm:ss")

		' Note that "message" itself it actually a collection of properties,
		' all of which are members of the node "message"

		classNode.InnerText = itemClass
		errorNode.InnerText = message
		procNameNode.InnerText = procName
		extraInfoNode.InnerText = extraInfo

		messageNode.AppendChild(classNode)
		messageNode.AppendChild(dt)
		messageNode.AppendChild(tm)
		messageNode.AppendChild(dtCombined)
		messageNode.AppendChild(errorNode)
		messageNode.AppendChild(procNameNode)
		messageNode.AppendChild(extraInfoNode)

		Dim rootNode As XmlElement
		rootNode = _xmlDoc.DocumentElement

		' When the root has no children, Item(0) is Nothing and InsertBefore appends instead, so
		' the first entry also works.
		rootNode.InsertBefore(messageNode, rootNode.ChildNodes.Item(0))

		_xmlDoc.Save(_sLogFileFullName)
	End Sub

	''' <summary>
	''' Sets _xmlDoc from the file at the computed path, or creates and saves a new file when none
	''' exists.
	''' </summary>
	Public Sub _getOrMakeDoc()
		If File.Exists(_sLogFileFullName) Then
			Dim doc As XmlDocument

			doc = New XmlDocument()
			doc.Load(_sLogFileFullName)
			_xmlDoc = doc
		Else
			_createLogFile()
		End If
	End Sub


	Private Sub _createLogFile()
		' Create the xml document container
		Dim doc As XmlDocument
		Dim decl As XmlDeclaration

		doc = New XmlDocument()
		' An empty encoding leaves the encoding attribute out of the declaration, and the
		' declaration is marked standalone.
		decl = doc.CreateXmlDeclaration("1.0", String.Empty, "yes")


		doc.PrependChild(decl)

		' Create the containing node

		Dim node As XmlElement
		node = doc.CreateElement(_rootNodeName)


		' The root attributes are written only when the file is created, so they describe the
		' session that first created it.
		node.SetAttribute("UserName", App.DefaultUserName)
		node.SetAttribute("MachineName", App.MachineName)
		node.SetAttribute("DomainName", App.DomainName)

		doc.AppendChild(node)

		' Save the document to a file and auto-indent the output.
		doc.Save(_sLogFileFullName)

		_xmlDoc = doc

	End Sub

	Private Function _getLogFileFullName() As String
		Dim appPath As String

		appPath = _getAssemblyPath()
		' The path stays Nothing when the assembly location cannot be read.
		If (appPath Is Nothing) Then Return Nothing

		Return appPath & "\" & _sLogFileName

	End Function

	''' <summary>
	''' Returns the directory of the executing assembly's file, or Nothing if the location or its
	''' directory cannot be read.
	''' </summary>
	Private Function _getAssemblyPath() As String
		Try
			' Begin with _location_ of log file.
			Dim executingAssembly As System.Reflection.Assembly
			executingAssembly = System.Reflection.Assembly.GetExecutingAssembly()
			Dim fi As System.IO.FileInfo
			fi = New System.IO.FileInfo(executingAssembly.Location)
			Dim dirPath As String
			dirPath = fi.DirectoryName()
			Return dirPath
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

End Class
