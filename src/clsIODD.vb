''' <summary>
''' class tells the type of an xml description
''' </summary>
Public Class clsIODD

#Region "declaration"
    Private Const IODD_NAMESPACE As String = "http://www.io-link.com/IODD/2010/10"

    Enum eIODDType
        NoIODDType = 0
        NotWellFormed = 1
        IODD1_1 = 2
    End Enum

    ''' <summary>
    ''' result of GetIODDType
    ''' </summary>
    Public Structure sIODDInfo
        Public IODDType As eIODDType
    End Structure
#End Region

#Region "public methods"
    ''' <summary>
    ''' get type of xml description
    ''' </summary>
    ''' <param name="File">filename of xml description</param>
    ''' <returns>IODD1_1 for an IODevice in the IODD 1.1 namespace</returns>
    Public Function GetIODDType(ByVal File As String) As sIODDInfo
        Dim Info As sIODDInfo
        Dim sXML As String = My.Computer.FileSystem.ReadAllText(File)
        Dim XML As New clsXMLInfo(sXML)

        If XML.IsNotWellFormed Then
            Info.IODDType = eIODDType.NotWellFormed
        ElseIf XML.GetValue("IODevice", "xmlns") = IODD_NAMESPACE Then
            Info.IODDType = eIODDType.IODD1_1
        Else
            Info.IODDType = eIODDType.NoIODDType
        End If
        Return Info
    End Function
#End Region

End Class
