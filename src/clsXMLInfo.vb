Imports System.Xml

''' <summary>
''' Class loads XML file into Normalized hierachical name value collection
''' </summary>

Public Class clsXMLInfo
#Region "declaration"
    Private Col_IODD As Specialized.NameValueCollection
    Public IsNotWellFormed As Boolean
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' constructor of clsXMLInfo
    ''' </summary>
    ''' <param name="sXML">xml string</param>
    Public Sub New(ByRef sXML As String)

		Dim tr As IO.TextReader
		Dim rd As XmlReader
		Dim s As String
		Dim Path() As String
		Col_IODD = New Specialized.NameValueCollection()
		tr = New IO.StringReader(sXML)
		' With no resolver, no external resources such as DTDs are loaded during reading.
		rd = New XmlTextReader(tr) With {.XmlResolver = Nothing}
		s = ""
		ReDim Path(-1)
		IsNotWellFormed = False
		Try
			With rd
				Dim SubPath, WPath As String
				Dim bGotIndex As Boolean
				Dim i, j, n, k As Integer
				While (.Read())
					Select Case rd.NodeType
						Case XmlNodeType.Element
							' Path keeps one entry per depth. Resizing drops entries of deeper
							' elements that are already closed.
							ReDim Preserve Path(rd.Depth)
							'if actual element is  not root - get index of higher elements
							If (rd.Depth <= (Path.Length - 1)) And (rd.Depth > 0) Then
								SubPath = ""
								For i = 0 To Path.Length - 2
									SubPath &= Path(i) & "\"
								Next
								WPath = SubPath & rd.Name
								bGotIndex = False
								' Keys are scanned from the newest back while they contain the
								' parent path. The first sibling gets no index, the second "(1)",
								' the third "(2)". For example, after "A\B\@x" a new B under A
								' becomes "B(1)", and after "A\B(1)\@x" it becomes "B(2)". An
								' element without attributes or text leaves no key, so the next
								' sibling does not see it.
								For i = Col_IODD.Count - 1 To 0 Step -1
									If InStr(Col_IODD.Keys(i), SubPath) <= 0 Then
										Exit For
									End If
									'get namespace
									If rd.Name = GetElementFromPath(SubPath, Col_IODD.Keys(i)) Then
										j = GetElementIndexFromPath(WPath, Col_IODD.Keys(i))
										Path(Path.Length - 1) = rd.Name & "(" & j & ")"
										bGotIndex = True
										Exit For
									End If
								Next
								If Not (bGotIndex) Then
									Path(Path.Length - 1) = rd.Name
								End If
							Else
								'else set node name into path
								Path(Path.Length - 1) = rd.Name
							End If
							If (rd.AttributeCount > 0) Then
								For n = 0 To rd.AttributeCount - 1
									' NameValueCollection.Add on an existing key appends the value
									' comma-separated instead of replacing it.
									rd.MoveToNextAttribute()
									'Element <==> Path + Attributes
									Col_IODD.Add(ElementPathToString(Path, rd.Name), rd.Value)
								Next
							End If
						Case XmlNodeType.Text
							s &= rd.Value
						Case XmlNodeType.CDATA
							s &= rd.Value
						Case XmlNodeType.EndElement
							' Text and CDATA are gathered until an end element and stored under
							' the current path. Empty text adds no key.
							If s <> "" Then
								'Element <==> Path + Attributes
								Col_IODD.Add(ElementPathToString(Path, ""), s)
								s = ""
							End If
						Case XmlNodeType.XmlDeclaration
							' The declaration precedes any element, so Path is empty and its keys
							' become "@version" and similar.
							If (rd.AttributeCount > 0) Then
								For k = 0 To rd.AttributeCount - 1
									rd.MoveToNextAttribute()
									'Element <==> Path + Attributes
									Col_IODD.Add(ElementPathToString(Path, rd.Name), rd.Value)
								Next
							End If
					End Select
				End While
			End With
		Catch ex As Exception
			' Any read error discards all collected values, so later lookups find nothing.
			Col_IODD.Clear()
			IsNotWellFormed = True
		End Try

		rd.Close()
		tr.Close()
	End Sub

    Private Function GetElementFromPath(ByVal CheckPath As String, ByVal Path As String) As String
        Dim S As String
        Dim p As Integer

        S = Mid(Path, CheckPath.Length + 1)
        ' Returns the element name after CheckPath without its index, or "" when the next segment
        ' is an attribute.
        If Mid(S, 1, 1) = "@" Then Return ""
        p = InStr(S, "(")
        If p > 0 Then
            S = Mid(S, 1, p - 1)
            Return S
        End If
        p = InStr(S, "\")
        If p = 0 Then Return S
        S = Mid(S, 1, p - 1)
        Return S
    End Function

    Private Function GetElementIndexFromPath(ByVal CheckPathWithElement As String, ByVal Path As String) As Integer
        Dim S As String
        S = Mid(Path, CheckPathWithElement.Length + 1)
        ' If the matching key has no index, the next sibling is 1; otherwise "(n)" gives n + 1.
        If Mid(S, 1, 1) = "\" Then Return 1
        Return CInt(Val(Mid(S, 2))) + 1
    End Function

    Private Function ElementPathToString(ByRef ElementPath() As String, ByVal AttributeName As String) As String

        Dim s As String = ""

        Dim i As Integer

        For i = 0 To ElementPath.Length - 1
            s &= ElementPath(i) & "\"
        Next
        If AttributeName <> "" Then
            s &= "@" & AttributeName
        Else
            ' Without an attribute the trailing "\" is dropped: {"A","B(1)"} gives "A\B(1)", and
            ' with "id" gives "A\B(1)\@id".
            s = Mid(s, 1, s.Length - 1)
        End If
        Return s

    End Function

    Private Function ElementNameWithoutIndex(ByVal ElementName As String) As String
        Dim p As Integer

        p = InStr(ElementName, "(")
        If p > 0 Then Return Mid(ElementName, 1, p - 1)
        Return ElementName
    End Function

    Private Function GetElementIndex(ByVal ElementName As String) As Integer
        Dim b, c As Integer

        b = InStr(ElementName, "(")
        If b > 0 Then
            c = InStr(ElementName, ")")
            Return CInt(Val(Mid(ElementName, b + 1, c - b - 1))) + 1
        Else
            Return 1
        End If
    End Function

	''' <summary>
	''' get value from hierachy path
	''' </summary>
	''' <param name="Path">hierachy path</param>
	''' <param name="ReturnAttribute">attribute name(attribute name needs '@'-sign as prefix)</param>
	''' <returns>string value or empty string if not found</returns>
	Public Function GetValue(ByVal Path As String, ByVal ReturnAttribute As String) As String
		Dim GetV As String

		' The attribute name is passed without "@", which is added here. A missing key returns
		' Nothing.
		If (Path <> "") And (ReturnAttribute <> "") Then Path &= "\@" & ReturnAttribute
		If (Path = "") And (Not (ReturnAttribute = "")) Then Path &= "@" & ReturnAttribute

		If InStr(Path, "(") = 0 Then
			GetV = Col_IODD(Path)
		Else
			' "(0)" is stripped because the first sibling is stored without an index, e.g.
			' "A\B(0)\C" is looked up as "A\B\C".
			Path = ElementPathClear0(Path)
			GetV = Col_IODD(Path)
		End If
		Return GetV

	End Function

	''' <summary>
	''' get number of elements as "path\elements"
	''' </summary>
	''' <param name="Path">path</param>
	''' <returns>return number of elements (0 = not found,1, 2, 3.......)</returns>
	Public Function GetNumberOfElements(ByVal Path As String) As Integer

		Dim Number As Integer = 0
		Dim n As Integer
		Dim allkeys() As String
		Dim key As String
		Dim lv1, lv2 As Integer

		'if last path is 0 (also equals namespace non existant) ignore all elements 0
		Path = ElementPathClear0(Path)

		allkeys = Col_IODD.AllKeys
		For Each key In allkeys
			' Keys "A\B\@x", "A\B(1)\@x" and "A\B(2)\C" give 3 for "A\B". Keys such as "A\Bx" do
			' not count.
			If Mid(key, 1, Path.Length) = Path Then
				If Mid(key, Path.Length + 1, 1) = "(" Then
					lv1 = Path.Length + 1
					lv2 = InStr(Mid(key, lv1), ")") + lv1 - 1
					n = CInt(Val(Mid(key, lv1 + 1, lv2 - lv1 - 1))) + 1
					If (n > Number) Then Number = n
				ElseIf Mid(key, Path.Length + 1, 1) = "\" Then
					'assume, that no (index) is used, so number of Path is 1
					n = 1
					If (n > Number) Then Number = n
				End If
			End If
		Next

		Return Number

	End Function

	''' <summary>
	''' spread all elements which equals namespace zero (000) 
	''' </summary>
	''' <param name="Path">path of elements</param>
	''' <returns>cleared path</returns>
	Private Function ElementPathClear0(ByVal Path As String) As String
		Dim l1, l2 As Integer
		Dim i As Integer
		Dim sIndex As String

		i = 1
		Do
			l1 = InStr(Mid(Path, i), "(")
			If (l1 = 0) Then Exit Do Else l1 += (i - 1)
			l2 = InStr(Mid(Path, i), ")") + (i - 1)
			i = l2 + 1
			sIndex = Mid(Path, l1 + 1, l2 - l1 - 1)
			If (Val(sIndex) = 0) Then
				Path = Mid(Path, 1, l1 - 1) & Mid(Path, l2 + 1)
				' the path is shorter now, so the scan goes on where the removed index stood
				i = l1
			End If
		Loop

		Return Path
	End Function

#End Region

End Class
