Imports System.IO
Imports System.Xml
Imports Xunit

' The tests share the temporary folder of the program, so none runs beside another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' These tests run Main end to end on a file written to the system temp folder and judge it by its
''' return value and by the console output captured through Console.SetOut.
''' </summary>
Public Class IODDCheckerTests

    ''' <summary>
    ''' The tests make their faults with String.Replace, so each search string must appear exactly
    ''' as written in this sample file, which is read from the working directory.
    ''' </summary>
    Private ReadOnly Sample As String = File.ReadAllText("Sample-IODD1.1.xml")
    ''' <summary>
    ''' The file sits beside TempPath, not in it, so removing the program's temporary folder leaves
    ''' it in place.
    ''' </summary>
    Private ReadOnly IoddFile As String = Path.Combine(Path.GetTempPath(), "IODDChecker-test.xml")
    Private Output As StringWriter

    ''' <summary>
    ''' write the IODD file and run the program on it with the arguments
    ''' </summary>
    Private Function Run(ByVal Xml As String, ByVal ParamArray Args() As String) As Integer
        File.WriteAllText(IoddFile, Xml)
        ' A fresh writer for each run means the assertions see only that run's output.
        Output = New StringWriter
        Console.SetOut(Output)
        ' The IODD path comes first and any options follow it; Main returns the error count, or -1
        ' after printing the usage.
        Return Main({IoddFile}.Concat(Args).ToArray())
    End Function

    <Fact>
    Public Sub Main_ChecksSampleFile()
        ' "-p" is not one of Main's own three parameters, so a parser must add it; this test
        ' expects it to turn on the "passed" lines.
        Assert.Equal(0, Run(Sample, "-p"))
        Assert.Contains("Schema validation: no errors", Output.ToString())
        Assert.Contains("Test case UnitCode: passed", Output.ToString())
        Assert.Contains("Business rules validation: no errors", Output.ToString())
        Assert.False(Directory.Exists(TempPath))
    End Sub

    <Fact>
    Public Sub Main_WrongParametersPrintUsage()
        ' Each set of arguments must end in Usage: no arguments, an unknown option, a missing
        ' file, the same file twice, "-p" without a file, and a log file in a folder that does not
        ' exist.
        For Each Args As String() In New String()() {New String() {}, New String() {"-x"}, New String() {"missing.xml"}, New String() {IoddFile, IoddFile}, New String() {"-p"}, New String() {"-l/missing/check.log"}}
            ' The file is rewritten on each pass so that the cases naming IoddFile find a valid
            ' file.
            File.WriteAllText(IoddFile, Sample)
            Output = New StringWriter
            Console.SetOut(Output)
            Assert.NotEqual(0, Main(Args))
            Assert.Contains("usage:", Output.ToString())
        Next
    End Sub

    <Fact>
    Public Sub Main_AppendsOutputToLogFile()
        Dim Log As String = Path.Combine(Path.GetTempPath(), "IODDChecker-test.log")
        ' Existing content proves the log is appended to, and because ConsoleWriteLine writes each
        ' line to both places, the rest of the log equals the console output.
        File.WriteAllText(Log, "before" & Environment.NewLine)
        Assert.Equal(0, Run(Sample, "-l" & Log))
        Assert.Equal("before" & Environment.NewLine & Output.ToString(), File.ReadAllText(Log))
    End Sub

    <Fact>
    Public Sub TempFolder_WritesAndRemovesAllFiles()
        Dim Temp As New clsTempFolder
        Assert.True(Temp.CreateTempFolder())
        ' CreateTempFolder must write 15 files, and XmlDocument.Load throws if any of them is not
        ' well-formed.
        Assert.Equal(15, Directory.GetFiles(TempPath).Length)
        For Each f As String In Directory.GetFiles(TempPath)
            Call New XmlDocument().Load(f)
        Next
        For Each f As String In Directory.GetFiles(TempPath, "*.xml")
            ' Every definitions file must pass the schema check; ReadFile returns Nothing when it
            ' does not.
            Assert.NotNull(ReadFile(f, TempPath & "\IODD-StandardDefinitions1.1.xsd", IODD_VERSION.xsd_1_1_IODD_StandardDefinitions1_1_XSD))
        Next
        Assert.True(Temp.RemoveTempFolder())
        Assert.False(Directory.Exists(TempPath))
    End Sub

    <Fact>
    Public Sub ReadFile_DefinitionsBrokenOrInvalidGiveNothing()
        Dim Temp As New clsTempFolder
        Dim Units As String = TempPath & "\IODD-StandardUnitDefinitions1.1.xml"
        Dim Xsd As String = TempPath & "\IODD-StandardDefinitions1.1.xsd"
        Dim Doc As XmlDocument
        Assert.True(Temp.CreateTempFolder())
        Doc = ReadFile(Units, Xsd, IODD_VERSION.xsd_1_1_IODD_StandardUnitDefinitions1_1_XSD)
        Assert.Equal(6, Doc.GetElementsByTagName("Unit").Count)
        ' Changing one code to "x" makes the file fail the schema, and cutting it down to an
        ' unclosed root makes it not well-formed; both give Nothing.
        File.WriteAllText(Units, File.ReadAllText(Units).Replace("code=""1001""", "code=""x"""))
        Assert.Null(ReadFile(Units, Xsd, IODD_VERSION.xsd_1_1_IODD_StandardUnitDefinitions1_1_XSD))
        File.WriteAllText(Units, "<IODDStandardUnitDefinitions>")
        Assert.Null(ReadFile(Units, Xsd, IODD_VERSION.xsd_1_1_IODD_StandardUnitDefinitions1_1_XSD))
        Assert.True(Temp.RemoveTempFolder())
    End Sub

    <Fact>
    Public Sub Schema_ErrorsAreCountedAndStopBusinessRules()
        ' Dropping crc and adding an unknown element gives two schema errors, and Main passes that
        ' count to the business rules, which then skip their check.
        Assert.Equal(2, Run(Sample.Replace("<Stamp crc=""123456789""/>", "<Stamp/><Unknown/>")))
        Assert.Contains("'crc'", Output.ToString())
        Assert.Contains("'Unknown'", Output.ToString())
        Assert.Contains("No business rules check with errors in schema validation", Output.ToString())
        ' The XmlException from the missing end tag is counted as one error.
        Assert.Equal(1, Run(Sample.Replace("</IODevice>", "")))
        Assert.Contains("Schema validation: 1 error(s)", Output.ToString())
    End Sub

    <Fact>
    Public Sub BusinessRules_UnknownStdVariableRefAndUnitCodeAreErrors()
        Assert.Equal(2, Run(Sample.Replace("""V_ProductName""", """V_Unknown""").Replace("unitCode=""1013""", "unitCode=""4242""")))
        Assert.Contains("id ""V_Unknown"" is not defined", Output.ToString())
        Assert.Contains("unitCode ""4242"" is not defined", Output.ToString())
    End Sub

    <Fact>
    Public Sub BusinessRules_MissingTranslationIsWarningHiddenByW()
        Dim Xml As String = Sample.Replace("<Text id=""TI_Distance"" value=""Abstand""/>", "")
        Assert.Equal(0, Run(Xml))
        Assert.Contains("text ""TI_Distance"" is missing in language ""de""", Output.ToString())
        Assert.Equal(0, Run(Xml, "-w"))
        Assert.DoesNotContain("TI_Distance", Output.ToString())
        ' Even with "-w", the shared myWarnings still counts the hidden warning.
        Assert.Equal(1, clsParser.myWarnings)
    End Sub

    <Fact>
    Public Sub XMLInfo_EachZeroIndexNamesTheFirstSibling()
        Dim Info As New clsXMLInfo("<R><A><B x=""1""/><B x=""2""/></A></R>")
        Assert.Equal("1", Info.GetValue("R(0)\A(0)\B(0)", "x"))
        Assert.Equal("2", Info.GetValue("R(0)\A(0)\B(1)", "x"))
    End Sub

    <Fact>
    Public Sub BusinessRules_NoIODDOrNotWellFormedIsOneError()
        Dim Rules As New clsBusinessRules
        Dim PL As New Dictionary(Of String, clsBaseParameter)
        ' Calling Rules.Check directly needs only "-f", which CheckSyntax enables with the file
        ' path.
        PL.Add("-f", New clsBaseParameter("-f", clsBaseParameter.eFormat.F_FILE, "<file>", ""))
        Rules.Parameters = PL
        ' A changed namespace gives NoIODDType, and an unclosed root gives NotWellFormed; each
        ' counts as one error.
        File.WriteAllText(IoddFile, Sample.Replace("2010/10", "2010/11"))
        PL("-f").CheckSyntax(IoddFile)
        Output = New StringWriter
        Console.SetOut(Output)
        Assert.Equal(1, Rules.Check(PL, 0))
        Assert.Contains("invalid type of xml description", Output.ToString())
        File.WriteAllText(IoddFile, "<IODevice>")
        Assert.Equal(1, Rules.Check(PL, 0))
        Assert.Contains("xml file is not well formed", Output.ToString())
    End Sub

End Class
