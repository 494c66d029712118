Imports System.Xml

''' <summary>
''' class holds the business rule test cases of an IODD file
''' </summary>
Public Class clsTestCases

#Region "declaration"
    Private Const PATH_VARIABLES As String = "IODevice\ProfileBody\DeviceFunction\VariableCollection\StdVariableRef"
    Private Const PATH_MENUS As String = "IODevice\ProfileBody\DeviceFunction\UserInterface\MenuCollection\Menu"
    Private Const PATH_TEXTS As String = "IODevice\ExternalTextCollection\"

    ''' <summary>
    ''' result of one test case
    ''' </summary>
    Public Structure sResult
        Public myErrors As Long
        Public myWarnings As Long
        Public myErrorsMsg As String
        Public myWarningsMsg As String
        Public noContinue As Boolean
    End Structure

    Private myIODD As clsXMLInfo
    ''' <summary>
    ''' names of the test cases
    ''' </summary>
    Public ReadOnly TCases As New List(Of String)
#End Region

#Region "constructor"
    ''' <summary>
    ''' constructor of clsTestCases
    ''' </summary>
    ''' <param name="File">filename of IODD file</param>
    ''' <param name="IODDType">type of IODD file, selects the test cases</param>
    Public Sub New(ByVal File As String, ByVal IODDType As clsIODD.eIODDType)
        Dim sXML As String = My.Computer.FileSystem.ReadAllText(File)
        myIODD = New clsXMLInfo(sXML)
        If IODDType = clsIODD.eIODDType.IODD1_1 Then TCases.AddRange({"StdVariableRef", "UnitCode", "Texts"})
    End Sub
#End Region

#Region "public methods"
    ''' <summary>
    ''' run one test case
    ''' </summary>
    ''' <param name="Name">name of test case</param>
    ''' <param name="bPosMessage">gives a message for a passed test case</param>
    ''' <returns>errors and warnings of the test case</returns>
    Public Function TestCase(ByVal Name As String, ByVal bPosMessage As Boolean) As sResult
        Dim Res As sResult
        Dim Errors As New List(Of String)
        Dim Warnings As New List(Of String)
        Dim Known As List(Of String)

        Select Case Name
            Case "StdVariableRef"
                Known = GetDefinitions("IODD-StandardDefinitions1.1", IODD_VERSION.xsd_1_1_IODD_StandardDefinitions1_1_XSD, "Variable", "id", Errors)
                Res.noContinue = Known Is Nothing
                If Not Res.noContinue Then CheckReferences(PATH_VARIABLES, "id", Known, Errors)
            Case "UnitCode"
                Known = GetDefinitions("IODD-StandardUnitDefinitions1.1", IODD_VERSION.xsd_1_1_IODD_StandardUnitDefinitions1_1_XSD, "Unit", "code", Errors)
                Res.noContinue = Known Is Nothing
                If Not Res.noContinue Then
                    For i As Integer = 0 To myIODD.GetNumberOfElements(PATH_MENUS) - 1
                        CheckReferences(PATH_MENUS & "(" & i & ")\VariableRef", "unitCode", Known, Errors)
                    Next
                End If
            Case "Texts"
                CheckTexts(Warnings)
        End Select

        Res.myErrors = Errors.Count
        Res.myWarnings = Warnings.Count
        If Errors.Count > 0 Then
            Res.myErrorsMsg = "Test case " & Name & ": " & Errors.Count & " error(s)" & Environment.NewLine
        ElseIf bPosMessage Then
            Res.myErrorsMsg = "Test case " & Name & ": passed" & Environment.NewLine
        Else
            Res.myErrorsMsg = ""
        End If
        Res.myWarningsMsg = ""
        For Each s As String In Errors
            Res.myErrorsMsg &= "  Error: " & s & Environment.NewLine
        Next
        For Each s As String In Warnings
            Res.myWarningsMsg &= "  Warning (" & Name & "): " & s & Environment.NewLine
        Next
        Return Res
    End Function
#End Region

#Region "private methods"
    ''' <summary>
    ''' get the values of one attribute of all elements of a definitions file in the temporary folder
    ''' </summary>
    ''' <param name="Definitions">definitions file name without extension</param>
    ''' <param name="Element">element of the definitions file</param>
    ''' <param name="Key">attribute of that element</param>
    ''' <param name="Errors">one error if the definitions file cannot be read</param>
    ''' <returns>the values, Nothing if the definitions file cannot be read</returns>
    Private Function GetDefinitions(ByVal Definitions As String, ByVal Version As IODD_VERSION, ByVal Element As String, ByVal Key As String, ByVal Errors As List(Of String)) As List(Of String)
        Dim Doc As XmlDocument
        Dim Known As New List(Of String)

        Doc = ReadFile(TempPath & "\" & Definitions & ".xml", TempPath & "\IODD-StandardDefinitions1.1.xsd", Version)
        If Doc Is Nothing Then
            Errors.Add(Definitions & ".xml cannot be read")
            Return Nothing
        End If
        For Each Node As XmlElement In Doc.GetElementsByTagName(Element)
            Known.Add(Node.GetAttribute(Key))
        Next
        Return Known
    End Function

    ''' <summary>
    ''' check that the attribute of each element "Path(n)" that has it is a known value
    ''' </summary>
    ''' <param name="Path">path of the elements</param>
    ''' <param name="Attribute">attribute to check</param>
    ''' <param name="Known">known values</param>
    ''' <param name="Errors">one error for each unknown value</param>
    Private Sub CheckReferences(ByVal Path As String, ByVal Attribute As String, ByVal Known As List(Of String), ByVal Errors As List(Of String))
        Dim Value As String

        For i As Integer = 0 To myIODD.GetNumberOfElements(Path) - 1
            Value = myIODD.GetValue(Path & "(" & i & ")", Attribute)
            If (Value IsNot Nothing) AndAlso Not Known.Contains(Value) Then Errors.Add(Attribute & " """ & Value & """ is not defined")
        Next
    End Sub

    ''' <summary>
    ''' check that each text of the primary language stands in each other language
    ''' </summary>
    ''' <param name="Warnings">one warning for each missing text</param>
    Private Sub CheckTexts(ByVal Warnings As List(Of String))
        Dim Primary, Texts As List(Of String)
        Dim Lang As String

        Primary = GetTextIds(PATH_TEXTS & "PrimaryLanguage")
        For i As Integer = 0 To myIODD.GetNumberOfElements(PATH_TEXTS & "Language") - 1
            Lang = myIODD.GetValue(PATH_TEXTS & "Language(" & i & ")", "xml:lang")
            Texts = GetTextIds(PATH_TEXTS & "Language(" & i & ")")
            For Each Id As String In Primary
                If Not Texts.Contains(Id) Then Warnings.Add("text """ & Id & """ is missing in language """ & Lang & """")
            Next
        Next
    End Sub

    ''' <summary>
    ''' get ids of all texts of one language
    ''' </summary>
    ''' <param name="Path">path of the language</param>
    Private Function GetTextIds(ByVal Path As String) As List(Of String)
        Dim Ids As New List(Of String)

        For i As Integer = 0 To myIODD.GetNumberOfElements(Path & "\Text") - 1
            Ids.Add(myIODD.GetValue(Path & "\Text(" & i & ")", "id"))
        Next
        Return Ids
    End Function
#End Region

End Class
