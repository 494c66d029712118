Imports IODDChecker.My.Resources
Imports System.IO

''' <summary>
''' contains structure of command line parameters
''' </summary>
Public Class clsBaseParameter
#Region "declaration"
	''' <summary>
	''' Results of CheckSyntax. C_NOMATCH means the argument belongs to another parameter; every
	''' other value means the key matched.
	''' </summary>
	Enum eCheck
		C_OK = 0
		C_PARAERROR = 1
		C_NOMATCH = 2
		C_PARAMISSING = 3
		C_MULTIPLE = 4
		C_ACCESSDENIED = 5
	End Enum

	Enum eFormat
		F_NOTHING = 0
		F_FILE = 1
		F_INT = 2
		F_FOLDER = 3
		F_LOGFILE = 4
	End Enum

	Public theUsage, theKey, theHelp As String
	Public theFormat As eFormat
	Public mMandatory As Boolean
	Public mMultiple As Boolean
	Public mDepend As String
	Public theValue As Collection
	Public mEnabled As Boolean

#End Region
#Region "constructor"
	''' <summary>
	''' constructor of ParameterList
	''' </summary>
	''' <param name="Key">Key strin of parameter</param>
	''' <param name="Format">Format of parameter</param>
	''' <param name="Usage">Usage string of parameter</param>
	''' <param name="Help">Help text string of parameter</param>
	''' <param name="bMandatory">Parameter needs to exists</param>
	''' <param name="bMultiple">Parameter is allowed multiple</param>
	''' <param name="sDepend">Parameter needs key paramerter to work</param>
	Public Sub New(ByVal Key As String, ByVal Format As eFormat, ByVal Usage As String, ByVal Help As String, Optional ByVal bMandatory As Boolean = False, Optional ByVal bMultiple As Boolean = False, Optional ByVal sDepend As String = "")
		' Usage is padded to 20 characters, e.g. "-p" plus 18 spaces. Longer usage strings are
		' kept unchanged.
		theUsage = Usage
		'format the usage 
		If theUsage.Length < 20 Then
			theUsage &= Space(20 - theUsage.Length)
		End If
		theKey = Key
		theHelp = Help
		theFormat = Format
		theValue = New Collection
		mEnabled = False
		mMandatory = bMandatory
		mMultiple = bMultiple
		mDepend = sDepend
	End Sub
#End Region
#Region "public methods"
	''' <summary>
	''' check syntax of parameter
	''' </summary>
	''' <param name="para">parameter to check</param>
	''' <returns>check result</returns>
	Public Function CheckSyntax(ByVal para As String) As eCheck

		' The key is matched case-insensitively as a prefix. The "-f" parameter also takes any
		' argument not starting with "-", so a bare file name is read as "-f".
		If ((UCase(Left(para, theKey.Length)) = UCase(theKey)) Or ((Left(para, 1) <> "-") And (theKey = "-f"))) Then
			' For "-f" the whole argument is the value. For other keys the value follows the key
			' directly, e.g. "-x12" with key "-x" gives "12".
			If (theKey <> "-f") Then
				'initial parameterstring must fit
				para = Mid(para, theKey.Length + 1)
			End If
			Select Case theFormat
				Case eFormat.F_NOTHING			'parameterstring must be empty
					If para = "" Then
						' The repeat check comes after the format check, so a malformed repeat
						' reports C_PARAERROR, not C_MULTIPLE.
						If (mEnabled) And Not (mMultiple) Then Return eCheck.C_MULTIPLE
						mEnabled = True
						Return eCheck.C_OK
					Else
						Return eCheck.C_PARAERROR
					End If
				Case eFormat.F_INT				'parameterstring must be numeric
					If IsNumeric(para) Then
						If (mEnabled) And Not (mMultiple) Then Return eCheck.C_MULTIPLE
						theValue.Add(CLng(para))
						mEnabled = True
						Return eCheck.C_OK
					Else
						Return eCheck.C_PARAERROR
					End If
				Case eFormat.F_FILE				'parameterstring must be an existing file
					If My.Computer.FileSystem.FileExists(para) Then
						If (mEnabled) And Not (mMultiple) Then Return eCheck.C_MULTIPLE
						theValue.Add(para)
						mEnabled = True
						Return eCheck.C_OK
					Else
						ConsoleWriteLine("File not found :""" & para & """")
						Return eCheck.C_PARAERROR
					End If
				Case eFormat.F_LOGFILE				'parameterstring must be an writeable file
					' Write access is tested before the repeat check. An existing file is opened
					' for append so its content is kept.
					If My.Computer.FileSystem.FileExists(para) Then
						'test write access
						Dim stream As StreamWriter
						Try
							stream = My.Computer.FileSystem.OpenTextFileWriter(para, True)
							stream.Close()
						Catch ex As Exception
							Return eCheck.C_ACCESSDENIED
						End Try
					Else
						'test write access
						Try
							' A missing file is created to prove it can be written, then deleted
							' again, so no file remains after the check.
							My.Computer.FileSystem.WriteAllText(para, "test", False)
						Catch ex As Exception
							Return eCheck.C_ACCESSDENIED
						End Try
						My.Computer.FileSystem.DeleteFile(para)
					End If
					If (mEnabled) And Not (mMultiple) Then Return eCheck.C_MULTIPLE
					theValue.Add(para)
					mEnabled = True
					Return eCheck.C_OK
				Case eFormat.F_FOLDER			'parameterstring must be an existing folder
					If My.Computer.FileSystem.DirectoryExists(para) Then
						If (mEnabled) And Not (mMultiple) Then Return eCheck.C_MULTIPLE
						theValue.Add(para)
						mEnabled = True
						Return eCheck.C_OK
					Else
						ConsoleWriteLine("Directory not found :""" & para & """")
						Return eCheck.C_PARAERROR
					End If
			End Select
		Else
			Return eCheck.C_NOMATCH				'doesn't fit initial parameterstring
		End If

	End Function

	''' <summary>
	''' property enable of parameter
	''' </summary>
	''' <value>true or false</value>
	''' <returns>true or false</returns>
	Public ReadOnly Property Enabled As Boolean
		Get
			Return mEnabled
		End Get
	End Property
#End Region

End Class
