Option Explicit On 
Option Strict On

Imports System.IO
Imports System.Xml

''' <summary>
''' The module keeps no fields, so each call depends only on its own arguments.
''' </summary>
Public Module IODDChecker

#Region "Enum IODD_VERSION"

    'Standard Definitions Versionen
    Public Enum IODD_VERSION
        INVALID_XSD = 10000

        ''' <summary>
        ''' The 1.1 schema values run from 10011 to 10020 without gaps, kept apart from INVALID_XSD
        ''' at 10000.
        ''' </summary>
        xsd_1_1_IODD1_1_XSD = 10011
        xsd_1_1_CommunicationProfileIOL_IODD1_1_XSD = 10012
        xsd_1_1_IODD_Communication1_1_XSD = 10013
        xsd_1_1_IODD_Datatypes1_1_XSD = 10014
        xsd_1_1_IODD_Events1_1_XSD = 10015
        xsd_1_1_IODD_Primitives1_1_XSD = 10016
        xsd_1_1_IODD_StandardDefinitions1_1_XSD = 10017
        xsd_1_1_IODD_UserInterface1_1_XSD = 10018
        xsd_1_1_IODD_Variables1_1_XSD = 10019
        xsd_1_1_IODD_StandardUnitDefinitions1_1_XSD = 10020

    End Enum

#End Region

#Region "Function ReadFile"

    ''' <summary>
    ''' File and XSDFile are paths, and Version alone decides which loader handles them.
    ''' </summary>
    Function ReadFile(ByVal File As String, ByVal XSDFile As String, ByVal Version As IODD_VERSION) As XmlDocument

        Dim Doc As XmlDocument

        ' Only the two standard definition versions go to CheckIODD11DefinitionsXML; every other
        ' value, INVALID_XSD included, goes to ValidateIODD11XMLFile.
        If (Version = IODD_VERSION.xsd_1_1_IODD_StandardDefinitions1_1_XSD) _
        Or (Version = IODD_VERSION.xsd_1_1_IODD_StandardUnitDefinitions1_1_XSD) Then
            Doc = CheckIODD11DefinitionsXML(File, XSDFile, Version)
        Else
            Doc = ValidateIODD11XMLFile(File, XSDFile, Version)
        End If

        Return Doc

    End Function

#End Region

#Region "IODDStandardDefinitions"

    Function CheckIODD11DefinitionsXML(ByVal File As String, ByVal XSDFile As String, ByVal Version As IODD_VERSION) As XmlDocument
        Dim Doc As XmlDocument = Nothing
        ' A missing, not well-formed or not valid file gives Nothing; Validate without a handler
        ' throws on the first error.
        Try
            Doc = ValidateIODD11XMLFile(File, XSDFile, Version)
            Doc.Validate(Nothing)
        Catch
            Doc = Nothing
        End Try
        Return Doc
    End Function

#End Region

#Region "IODDChecker"

    '*************************************************************

    Function ValidateIODD11XMLFile(ByVal File As String, ByVal XSDFile As String, ByVal Version As IODD_VERSION) As XmlDocument

        Dim Doc As XmlDocument
        Dim xrTarget As XmlReader

        Doc = New XmlDocument

        'Create a reader of the source file; the reader itself does not validate.
        xrTarget = XmlReader.Create(File, New XmlReaderSettings() With {.DtdProcessing = DtdProcessing.Prohibit})

        Try
            'XSD Validierung des XMLs

            'ISDU XSD 1.0 IODD1.0.xsd
            Doc.Schemas.Add(Nothing, XSDFile)

            'Load the file; the caller validates it against Doc.Schemas with Doc.Validate.
            Doc.Load(xrTarget)
        Finally
            xrTarget.Close()
        End Try

        Return Doc

    End Function

#End Region

End Module
