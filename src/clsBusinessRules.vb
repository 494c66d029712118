''' <summary>
''' class steers business rules check of IODD file
''' </summary>
''' <remarks>loads the IODD file, load the test cases and call check functions</remarks>
Public Class clsBusinessRules
	Inherits clsParser

#Region "declaration"
    ''' <summary>
    ''' Registers the flag with format F_NOTHING, so it takes no value after the key; it is optional
    ''' and may appear only once.
    ''' </summary>
    Private Const CMD_POS_MESSAGE As String = "-p"

#End Region

#Region "public methods"
    ''' <summary>
    ''' Adds all business rule specific parameters
    ''' </summary>
    Public Overrides Sub AddParserSpecificParameters(ByRef Parameters As Dictionary(Of String, clsBaseParameter))
        ' The base parameters are added first; Dictionary.Add throws on a duplicate key, so "-p"
        ' must not already be in the dictionary.
        MyBase.AddParserSpecificParameters(Parameters)
        Parameters.Add(CMD_POS_MESSAGE, New clsBaseParameter(CMD_POS_MESSAGE, clsBaseParameter.eFormat.F_NOTHING, CMD_POS_MESSAGE, "enables output test case in spite of positive result. Default: Output test case only with warnings or errors", False, False))
    End Sub

    ''' <summary>
    ''' check IODD file business rules
    ''' </summary>
    ''' <returns>number of errors</returns>
    Public Overrides Function Check(ByVal PL As Generic.Dictionary(Of String, clsBaseParameter), ByVal errCount As Integer) As Integer
        ' Both counters are Shared in clsParser, so they are reset here to keep earlier checks
        ' from adding to this result.
        myErrors = 0
        myWarnings = 0

        ConsoleMessage("")
        ' errCount is the error count from schema validation; any schema error skips the whole
        ' business rules check.
        If errCount > 0 Then
            ConsoleMessage("No business rules check with errors in schema validation")
            ConsoleWriteLine("")
        Else

            ConsoleMessage("Business rules: Check .........................")

            Dim tc As clsTestCases
            Dim iodd As clsIODD.eIODDType
            Dim sRes As String
            Dim Res As clsTestCases.sResult
            Dim c As clsIODD
            Dim oneTC As String
            Dim bPosMessage As Boolean = False
            Dim bWarnings As Boolean = True
            ' bPosMessage turns on output for passing test cases; an enabled "-w" parameter sets
            ' bWarnings to False, which hides warning text while warnings are still counted.
            If PL.ContainsKey(CMD_POS_MESSAGE) Then bPosMessage = PL(CMD_POS_MESSAGE).mEnabled
            If PL.ContainsKey("-w") Then bWarnings = Not PL("-w").mEnabled

            c = New clsIODD
            With c.GetIODDType(GetFileName())
                iodd = .IODDType
                ' A file that is not an IODD or not well formed returns 1 before any test case
                ' runs.
                If iodd = clsIODD.eIODDType.NoIODDType Then
                    ConsoleMessage("invalid type of xml description")
                    ConsoleMessage("no check")
                    Return 1
                End If
                If iodd = clsIODD.eIODDType.NotWellFormed Then
                    ConsoleMessage("xml file is not well formed")
                    ConsoleMessage("no check")
                    Return 1
                End If
            End With
            ' The test cases are built for the detected IODD type and run in the order of TCases.
            tc = New clsTestCases(GetFileName(), iodd)
            For Each oneTC In tc.TCases
                sRes = ""
                Res = tc.TestCase(oneTC, bPosMessage)
                myErrors += Res.myErrors
                myWarnings += Res.myWarnings
                ' Error text is shown only with "-p" or when the case has errors; for example,
                ' with 0 errors, 2 warnings and no "-p" or "-w", only the warning text is printed.
                If bPosMessage Or Res.myErrors > 0 Then sRes = Res.myErrorsMsg
                If Res.myWarnings > 0 And bWarnings Then
                    If Not Res.myWarningsMsg = "" Then sRes &= Res.myWarningsMsg
                End If
                If Not sRes = "" Then ConsoleMessage(sRes)
                ' noContinue stops the remaining test cases, but the counts gathered so far are
                ' still returned.
                If Res.noContinue Then Exit For
            Next
            If myErrors = 0 Then
                ConsoleWriteLine("Business rules validation: no errors")
                ConsoleWriteLine("")
            End If

            ' The Long error total becomes the Integer result; warnings are not part of it.
            Return CInt(myErrors)
        End If
    End Function

#End Region

End Class
