' Rebuilds the folder TempPath and fills it with the IODD schema (.xsd) and definition (.xml)
' texts taken from embedded resources, so that IODD1.1.xsd, the file GetSchemaPath returns, has
' the other files beside it. CreateTempFolder first clears any old folder with RemoveTempFolder,
' then creates it and writes every file. Both methods report failure as False instead of throwing.
Imports System.IO

''' <summary>
''' class creates and deletes temporary files
''' </summary>
''' <remarks>copy all needed File from resource into temporary folder</remarks>
Public Class clsTempFolder

#Region "public methods"

	''' <summary>
	''' create TempFolder and copy temporary file into one folder
	''' </summary>
	''' <returns>true or false</returns>
	Public Function CreateTempFolder() As Boolean
        Dim s As String

		' An existing folder would make MkDir fail and could leave stale files, so it is removed
		' first; if removal fails, creation stops.
		If Not (RemoveTempFolder()) Then Return False
		Try
			MkDir(TempPath)
		Catch
			Return False
		End Try

		' The trailing backslash lets each file name be appended directly.
		Dim Folder As String = TempPath & "\"

		' One Try covers every write, so the first failing write returns False and leaves the
		' files already written in place.
		Try

            s = My.Resources.IODD_Communication1_1.ToString
            ' With append set to False, each call replaces the whole file content.
            My.Computer.FileSystem.WriteAllText(Folder & "IODD-Communication1.1.xsd", s, False)
            s = My.Resources.IODD_Datatypes1_1.ToString
            My.Computer.FileSystem.WriteAllText(Folder & "IODD-Datatypes1.1.xsd", s, False)
            s = My.Resources.IODD_Events1_1.ToString
            My.Computer.FileSystem.WriteAllText(Folder & "IODD-Events1.1.xsd", s, False)
            s = My.Resources.IODD_Primitives1_1.ToString
            My.Computer.FileSystem.WriteAllText(Folder & "IODD-Primitives1.1.xsd", s, False)
            s = My.Resources.IODD_StandardDefinitions1_1_XML.ToString
            ' The .xml files go through WriteStringToFile, which makes the same WriteAllText call.
            WriteStringToFile(Folder & "IODD-StandardDefinitions1.1.xml", s, False)
            s = My.Resources.IODD_StandardDefinitions1_1_de_XML.ToString
            WriteStringToFile(Folder & "IODD-StandardDefinitions1.1-de.xml", s, False)
            s = My.Resources.IODD_StandardDefinitions1_1_fr_XML.ToString
            WriteStringToFile(Folder & "IODD-StandardDefinitions1.1-fr.xml", s, False)
            s = My.Resources.IODD_StandardDefinitions1_1.ToString
            My.Computer.FileSystem.WriteAllText(Folder & "IODD-StandardDefinitions1.1.xsd", s, False)
            s = My.Resources.IODD_StandardUnitDefinitions1_1_XML.ToString
            WriteStringToFile(Folder & "IODD-StandardUnitDefinitions1.1.xml", s, False)
            s = My.Resources.IODD_StandardUnitDefinitions1_1_de_XML.ToString
            WriteStringToFile(Folder & "IODD-StandardUnitDefinitions1.1-de.xml", s, False)
            s = My.Resources.IODD_StandardUnitDefinitions1_1_fr_XML.ToString
            WriteStringToFile(Folder & "IODD-StandardUnitDefinitions1.1-fr.xml", s, False)
            s = My.Resources.IODD_UserInterface1_1.ToString
            My.Computer.FileSystem.WriteAllText(Folder & "IODD-UserInterface1.1.xsd", s, False)
            s = My.Resources.IODD_Variables1_1.ToString
            My.Computer.FileSystem.WriteAllText(Folder & "IODD-Variables1.1.xsd", s, False)
            s = My.Resources.IODD1_1.ToString
            My.Computer.FileSystem.WriteAllText(Folder & "IODD1.1.xsd", s, False)
            s = My.Resources.xml.ToString
            My.Computer.FileSystem.WriteAllText(Folder & "xml.xsd", s, False)
        Catch
            Return False
        End Try

        Return True
    End Function

    Private Sub WriteStringToFile(ByVal Datei As String, ByVal Text As String, ByVal append As Boolean)
        My.Computer.FileSystem.WriteAllText(Datei, Text, append)
    End Sub

    ''' <summary>
    ''' Remove all temp. Files 
    ''' </summary>
    Public Function RemoveTempFolder() As Boolean
		Try
			' Dir returns "" when no file matches, so Kill runs only if there is at least one file
			' to delete.
			If Not (Dir(TempPath & "\" & "*.*", FileAttribute.Normal) = "") Then Kill(TempPath & "\" & "*.*")
			' RmDir removes only an empty folder, so the files must be deleted on the line before.
			If Not (Dir(TempPath, FileAttribute.Directory) = "") Then RmDir(TempPath)
		Catch
			Return False
        End Try
        
        ' True is also returned when the folder did not exist.
        Return True
    End Function
#End Region

End Class
