Imports System.IO

''' <summary>
''' start of the program: reads the command line, runs the parsers and returns the number of errors
''' </summary>
Public Module modMain

#Region "declaration"
    ''' <summary>
    ''' folder of the schema and definitions files, created and removed by clsTempFolder
    ''' </summary>
    Public ReadOnly TempPath As String = Path.Combine(Path.GetTempPath(), "IODDChecker")

    Private Const CMD_FILE As String = "-f"
    Private Const CMD_NO_WARNINGS As String = "-w"
    Private Const CMD_LOGFILE As String = "-l"

    ''' <summary>
    ''' log file of the running check, empty when none is given
    ''' </summary>
    Private LogFile As String = ""
#End Region

#Region "public methods"
    ''' <summary>
    ''' print out a line on the console and append it to the log file
    ''' </summary>
    ''' <param name="Msg">Message to print out</param>
    Public Sub ConsoleWriteLine(ByVal Msg As String)
        Console.WriteLine(Msg)
        If LogFile <> "" Then My.Computer.FileSystem.WriteAllText(LogFile, Msg & Environment.NewLine, True)
    End Sub

    ''' <summary>
    ''' check an IODD file with the schema and the business rules
    ''' </summary>
    ''' <param name="args">command line arguments</param>
    ''' <returns>number of errors, -1 for a wrong command line or no temporary folder</returns>
    Public Function Main(ByVal args() As String) As Integer
        Dim Parameters As New Dictionary(Of String, clsBaseParameter)
        Dim Parsers() As clsParser = {New clsSchemaCheck, New clsBusinessRules}
        Dim Para As clsBaseParameter
        Dim Res As clsBaseParameter.eCheck
        Dim TempFolder As New clsTempFolder
        Dim errCount As Integer = 0

        LogFile = ""
        Parameters.Add(CMD_FILE, New clsBaseParameter(CMD_FILE, clsBaseParameter.eFormat.F_FILE, "<file>", "IODD file to check", True))
        Parameters.Add(CMD_NO_WARNINGS, New clsBaseParameter(CMD_NO_WARNINGS, clsBaseParameter.eFormat.F_NOTHING, CMD_NO_WARNINGS, "hides warnings, which are still counted"))
        Parameters.Add(CMD_LOGFILE, New clsBaseParameter(CMD_LOGFILE, clsBaseParameter.eFormat.F_LOGFILE, CMD_LOGFILE & "<file>", "appends the output to a log file"))
        For Each Parser As clsParser In Parsers
            Parser.AddParserSpecificParameters(Parameters)
            Parser.Parameters = Parameters
        Next

        If args.Length = 0 Then Return Usage("no IODD file given", Parameters)
        For Each Arg As String In args
            Res = clsBaseParameter.eCheck.C_NOMATCH
            For Each Para In Parameters.Values
                Res = Para.CheckSyntax(Arg)
                If Res <> clsBaseParameter.eCheck.C_NOMATCH Then Exit For
            Next
            Select Case Res
                Case clsBaseParameter.eCheck.C_NOMATCH : Return Usage("unknown parameter: " & Arg, Parameters)
                Case clsBaseParameter.eCheck.C_PARAERROR : Return Usage("invalid parameter: " & Arg, Parameters)
                Case clsBaseParameter.eCheck.C_MULTIPLE : Return Usage("parameter given more than once: " & Arg, Parameters)
                Case clsBaseParameter.eCheck.C_ACCESSDENIED : Return Usage("no write access: " & Arg, Parameters)
            End Select
        Next
        For Each Para In Parameters.Values
            If Para.mMandatory And Not Para.Enabled Then Return Usage("missing parameter: " & Para.theUsage.Trim, Parameters)
        Next
        If Parameters(CMD_LOGFILE).Enabled Then LogFile = CStr(Parameters(CMD_LOGFILE).theValue.Item(1))

        If Not TempFolder.CreateTempFolder() Then
            ConsoleWriteLine("temporary folder cannot be created: " & TempPath)
            Return -1
        End If
        For Each Parser As clsParser In Parsers
            errCount += Parser.Check(Parameters, errCount)
        Next
        TempFolder.RemoveTempFolder()
        Return errCount
    End Function
#End Region

#Region "private methods"
    ''' <summary>
    ''' print out the message and the usage of all parameters
    ''' </summary>
    ''' <returns>-1</returns>
    Private Function Usage(ByVal Msg As String, ByVal Parameters As Dictionary(Of String, clsBaseParameter)) As Integer
        ConsoleWriteLine(Msg)
        ConsoleWriteLine("usage: IODDChecker <file> [options]")
        For Each Para As clsBaseParameter In Parameters.Values
            ConsoleWriteLine("  " & Para.theUsage & Para.theHelp)
        Next
        Return -1
    End Function
#End Region

End Module
