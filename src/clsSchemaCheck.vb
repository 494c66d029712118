Imports System.Xml
Imports System.Xml.Schema

''' <summary>
''' class checks the IODD file against the IODD 1.1 schema
''' </summary>
''' <remarks>runs before the business rules, which need a schema-valid file</remarks>
Public Class clsSchemaCheck
    Inherits clsParser

#Region "public methods"
    ''' <summary>
    ''' validate IODD file against the schema in the temporary folder
    ''' </summary>
    ''' <returns>number of errors</returns>
    Public Overrides Function Check(ByVal PL As Generic.Dictionary(Of String, clsBaseParameter), ByVal errCount As Integer) As Integer
        myErrors = 0
        myWarnings = 0

        ConsoleMessage("Schema validation: Check .........................")
        Try
            ReadFile(GetFileName(), GetSchemaPath(), IODD_VERSION.xsd_1_1_IODD1_1_XSD).Validate(AddressOf ValidationMessage)
        Catch ex As XmlException
            ' a file that is not well-formed is one error
            myErrors += 1
            ConsoleMessage("Error: " & ex.Message)
        End Try
        If myErrors = 0 Then
            ConsoleMessage("Schema validation: no errors")
        Else
            ConsoleMessage("Schema validation: " & myErrors & " error(s)")
        End If

        Return CInt(myErrors)
    End Function
#End Region

#Region "private methods"
    ''' <summary>
    ''' count and print out one validation error or warning
    ''' </summary>
    Private Sub ValidationMessage(ByVal sender As Object, ByVal e As ValidationEventArgs)
        If e.Severity = XmlSeverityType.Error Then
            myErrors += 1
            ConsoleMessage("Error: " & e.Message)
        Else
            myWarnings += 1
            ConsoleMessage("Warning: " & e.Message)
        End If
    End Sub
#End Region

End Class
