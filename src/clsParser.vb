Imports System.IO
Imports System.Xml.Schema

''' <summary>
''' Correct interface for different parsers
''' </summary>
Public MustInherit Class clsParser

#Region "declaration"
    Private myParameters As Dictionary(Of String, clsBaseParameter)
    ''' <summary>
    ''' Shared, so all parsers add to one pair of counters; Check overrides reset them first.
    ''' </summary>
    Protected Shared myErrors As Long
	Public Shared myWarnings As Long
#End Region

#Region "public methods"
    ''' <summary>
    ''' The base implementation resets the counters and returns 0.
    ''' </summary>
    Public Overridable Function Check(ByVal PL As Generic.Dictionary(Of String, clsBaseParameter), ByVal errCount As Integer) As Integer
		myErrors = 0
		myWarnings = 0
	End Function

    Public Overridable Sub AddParserSpecificParameters(ByRef Parameters As Dictionary(Of String, clsBaseParameter))
    End Sub

    ''' <summary>
    ''' property store all Parameters
    ''' </summary>
    Public Property Parameters() As Object
        Get
            Return myParameters
        End Get
        Set(ByVal value As Object)
            ' Any value that is not this dictionary type makes the cast throw.
            myParameters = CType(value, Dictionary(Of String, clsBaseParameter))
        End Set
    End Property


    ''' <summary>
    ''' print out console messages
    ''' </summary>
    ''' <param name="Msg">Message to print out</param>
    Public Sub ConsoleMessage(ByVal Msg As String)
		ConsoleWriteLine(Msg)
	End Sub

	''' <summary>
	''' return the filename of IODD file
	''' </summary>
	''' <returns>filename of IODD file</returns>
	Public Function GetFileName() As String
        If myParameters.ContainsKey("-f") Then
            ' Collection is 1-based, so Item(1) is the first value given for "-f". Without "-f"
            ' the result is an empty string.
            Return CStr(myParameters("-f").theValue.Item(1))
        End If
        Return ""

    End Function

	''' <summary>
	''' return the filename of schema in temporary folder
	''' </summary>
	''' <returns>schema path</returns>
	Public Function GetSchemaPath() As String
		' The file name must match the one written by CreateTempFolder.
		Return TempPath & "\IODD1.1.xsd"
	End Function

#End Region

End Class
