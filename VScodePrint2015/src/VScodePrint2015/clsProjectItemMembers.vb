' Builds an outline of the code in one project item: a SortedList of OutlineItem records keyed by
' each element's start line. ScanProjectItem is the entry point. It skips the work when the item
' is Nothing, is not an open document, or is the item scanned last; otherwise it clears the list,
' walks the file's top-level code elements and records the item's storage name.
' subRefreshPerProjectItem handles each element by kind and recurses into namespaces, classes and
' modules. When a start line is already taken, subFixCodeElementLineNumbers looks for the
' element's lines in the document text instead.
Imports Support
Imports EnvDTE

Namespace VScodePrint2015

    Public Class clsProjectItemMembers

        Private Const msClass As String = "clsProjectItemMembers"

        ''' <summary>
        ''' Keyed by start line. SortedList.Add throws on a duplicate key, which is why every insert
        ''' below checks ContainsKey first. Entries come out in line order.
        ''' </summary>
        Private ms_Col As SortedList = New SortedList

        ''' <summary>
        ''' Set by ScanProjectItem before any walk; subRefreshPerProjectItem writes progress through
        ''' it, so it must be set before that method runs.
        ''' </summary>
        Private m_Status As SolutionExplorerWindow

        ''' <summary>
        ''' Holds the storage name of the last scanned item; while it matches, ScanProjectItem keeps
        ''' the current list instead of scanning again.
        ''' </summary>
        Private ms_PreviousProjectItemCode As String


        ''' <summary>
        ''' Records aCodeElement1 in ms_Col when it belongs to aProjectItem, then recurses into its
        ''' members. Namespaces, classes and modules are recorded and walked; functions and
        ''' properties are recorded as leaves; variables and all other kinds, together with their
        ''' members, are ignored. Errors are caught in each call, so a failing element is logged and
        ''' the parent's loop goes on with its siblings.
        ''' </summary>
        Private Sub subRefreshPerProjectItem(ByVal aCodeElement1 As CodeElement, ByVal aProjectItem As EnvDTE.ProjectItem)

            Dim methodName As String = ""
            Try
                AddInModule.Logger.LogStatus(ResourceLoader.Load_String_From_Text_File(24782), ResourceLoader.Load_String_From_Text_File(33402), "")

                Dim members As CodeElements = Nothing
                Dim subcodeElement As CodeElement
                Dim aProject As Project
                Dim msIsVBNamespace As String
                Dim namespaceName As String = ""
                Dim elementProjectItem As EnvDTE.ProjectItem = Nothing
                Dim ErrMessage As Exception
                Dim itemCount As Integer


                If aCodeElement1 Is Nothing = False Then
                    Try
                        ' An element whose ProjectItem cannot be read keeps Nothing here and is
                        ' skipped below.
                        elementProjectItem = aCodeElement1.ProjectItem
                    Catch ErrMessage
                    End Try

                    If aProjectItem IsNot Nothing And elementProjectItem IsNot Nothing Then

                        itemCount = ms_Col.Count

                        ' Progress goes to the output window when the count is a multiple of 10,
                        ' including 0, so at counts 0, 10, 20 and so on. The count is taken before
                        ' anything is added, so when an element adds nothing, the next call can
                        ' write the same line again.
                        If itemCount Mod 10 = 0 Then
                            m_Status.OutputWindowWriteLine(String.Format(ResourceLoader.Load_String_From_Text_File(33445), itemCount))
                        End If
                        ' Items are compared by Name only, so an element whose item has the same
                        ' name as the scanned one also passes.
                        If aProjectItem.Name = elementProjectItem.Name Then
                            Try

                                Select Case aCodeElement1.Kind

                                    Case vsCMElement.vsCMElementNamespace

                                        Dim aNamespace As CodeNamespace = CType(aCodeElement1, CodeNamespace)

                                        Dim aClass As New AddInModule.OutlineItem

                                        aClass.Name = aNamespace.Name
                                        aClass.StartLine = aNamespace.StartPoint.Line
                                        aClass.EndLine = aNamespace.EndPoint.Line
                                        aClass.Kind = aNamespace.Kind
                                        ' LanguageKind comes from the element together with the
                                        ' project that holds its item.
                                        aClass.LanguageKind = AddInModule.fnCodeLanguage(AddInModule.fnProjectOfItem(aNamespace.ProjectItem), aCodeElement1)
                                        aClass.Codeelement = aNamespace

                                        ' On a start-line collision, the element's StartLine is
                                        ' set to -1 and searched for by name and kind in the text
                                        ' instead, and the element is added only if the line it
                                        ' ends with is still free. If the search finds nothing it
                                        ' stays at -1, and only the first such element is ever
                                        ' stored.
                                        If ms_Col.ContainsKey(aClass.StartLine) = True Then
                                            Dim bClass As AddInModule.OutlineItem = aClass
                                            bClass.StartLine = -1
                                            subFixCodeElementLineNumbers(bClass)
                                            If ms_Col.ContainsKey(bClass.StartLine) = False Then
                                                ms_Col.Add(bClass.StartLine, bClass)
                                            End If
                                        Else
                                            ms_Col.Add(aClass.StartLine, aClass)
                                        End If
                                        ' Members are walked only after the namespace itself is
                                        ' stored, so an outer element claims a shared start line
                                        ' before its children do.
                                        members = aNamespace.Members

                                        For Each subcodeElement In members
                                            subRefreshPerProjectItem(subcodeElement, aProjectItem)
                                        Next


                                    Case vsCMElement.vsCMElementClass

                                        Dim aClass As CodeClass = CType(aCodeElement1, CodeClass)
                                        Dim ThisGlobalClass As New AddInModule.OutlineItem
                                        ' StartLine keeps the line of the element's StartPoint.
                                        ' DefinitionStartLine moves to the header-with-attributes
                                        ' part when the code model can give it, and otherwise
                                        ' equals StartLine.
                                        Dim tempPoint2 As EditPoint = aCodeElement1.StartPoint.CreateEditPoint()

                                        Dim beginLine, beginDefinitionLine As Integer


                                        beginLine = tempPoint2.Line
                                        beginDefinitionLine = tempPoint2.Line
                                        Try
                                            tempPoint2.MoveToPoint(aClass.GetStartPoint(vsCMPart.vsCMPartHeaderWithAttributes))
                                            beginDefinitionLine = tempPoint2.Line
                                        Catch ErrMessage
                                        End Try


                                        ThisGlobalClass.Name = aClass.Name
                                        ThisGlobalClass.StartLine = beginLine
                                        ThisGlobalClass.EndLine = aClass.EndPoint.Line
                                        ThisGlobalClass.DefinitionStartLine = beginDefinitionLine
                                        ThisGlobalClass.Kind = aClass.Kind
                                        ThisGlobalClass.LanguageKind = AddInModule.fnCodeLanguage(AddInModule.fnProjectOfItem(aClass.ProjectItem), aCodeElement1)
                                        ThisGlobalClass.Codeelement = aClass


                                        ' Same collision handling as in the namespace case.
                                        If ms_Col.ContainsKey(ThisGlobalClass.StartLine) = True Then
                                            Dim bClass As AddInModule.OutlineItem = ThisGlobalClass
                                            bClass.StartLine = -1
                                            subFixCodeElementLineNumbers(bClass)
                                            If ms_Col.ContainsKey(bClass.StartLine) = False Then
                                                ms_Col.Add(bClass.StartLine, bClass)
                                            End If
                                        Else
                                            ms_Col.Add(ThisGlobalClass.StartLine, ThisGlobalClass)
                                        End If
                                        members = aClass.Members

                                        For Each subcodeElement In members
                                            subRefreshPerProjectItem(subcodeElement, aProjectItem)
                                        Next
                                    ' Modules are read through CodeClass, and unlike classes they
                                    ' get no DefinitionStartLine.
                                    Case vsCMElement.vsCMElementModule

                                        Dim aModule As CodeClass = CType(aCodeElement1, CodeClass)
                                        Dim ThisGlobalModule As New AddInModule.OutlineItem

                                        ThisGlobalModule.Name = aModule.Name
                                        ThisGlobalModule.StartLine = aModule.StartPoint.Line
                                        ThisGlobalModule.EndLine = aModule.EndPoint.Line
                                        ThisGlobalModule.Kind = aModule.Kind
                                        ThisGlobalModule.LanguageKind = AddInModule.fnCodeLanguage(AddInModule.fnProjectOfItem(aModule.ProjectItem), aCodeElement1)
                                        ThisGlobalModule.Codeelement = aModule


                                        If ms_Col.ContainsKey(ThisGlobalModule.StartLine) = True Then
                                            Dim bClass As AddInModule.OutlineItem = ThisGlobalModule
                                            bClass.StartLine = -1
                                            subFixCodeElementLineNumbers(bClass)
                                            If ms_Col.ContainsKey(bClass.StartLine) = False Then
                                                ms_Col.Add(bClass.StartLine, bClass)
                                            End If
                                        Else
                                            ms_Col.Add(ThisGlobalModule.StartLine, ThisGlobalModule)
                                        End If
                                        members = aModule.Members

                                        For Each subcodeElement In members
                                            subRefreshPerProjectItem(subcodeElement, aProjectItem)
                                        Next

                                    Case vsCMElement.vsCMElementFunction

                                        Dim aFunction As CodeFunction
                                        Dim functionText As String = ""
                                        Dim beginHeaderLine As Integer = -1
                                        Dim tempPoint2 As EditPoint

                                        Dim beginLine, beginDefinitionLine As Integer

                                        tempPoint2 = aCodeElement1.StartPoint.CreateEditPoint()
                                        beginLine = tempPoint2.Line
                                        beginDefinitionLine = tempPoint2.Line
                                        aFunction = CType(aCodeElement1, CodeFunction)
                                        Try
                                            Dim pt As TextPoint = aFunction.GetStartPoint(vsCMPart.vsCMPartHeaderWithAttributes)
                                            ' tempPoint2 is moved, not replaced, so a failed move
                                            ' leaves it on the start line, and the next fallback
                                            ' uses that line.
                                            tempPoint2.MoveToPoint(pt)
                                            beginDefinitionLine = tempPoint2.Line

                                        Catch ErrMessage

                                        End Try

                                        beginHeaderLine = tempPoint2.Line
                                        Try

                                            tempPoint2.MoveToPoint(aFunction.GetStartPoint(vsCMPart.vsCMPartBody))
                                            beginHeaderLine = tempPoint2.Line
                                        Catch ErrMessage
                                        End Try

                                        Dim aFunctionCode As New AddInModule.OutlineItem
                                        aFunctionCode.Name = aFunction.Name
                                        aFunctionCode.StartLine = beginLine
                                        aFunctionCode.DefinitionStartLine = beginDefinitionLine
                                        aFunctionCode.EndLine = aFunction.EndPoint.Line
                                        aFunctionCode.HeaderStartLine = beginHeaderLine
                                        aFunctionCode.Kind = aFunction.Kind
                                        aFunctionCode.LanguageKind = AddInModule.fnCodeLanguage(AddInModule.fnProjectOfItem(aFunction.ProjectItem), aCodeElement1)
                                        aFunctionCode.Codeelement = aFunction


                                        ' Functions and properties use the same collision handling
                                        ' as namespaces, and they have no members to walk.
                                        If ms_Col.ContainsKey(aFunctionCode.StartLine) = True Then
                                            Dim bFunctionCode As AddInModule.OutlineItem = aFunctionCode
                                            bFunctionCode.StartLine = -1

                                            subFixCodeElementLineNumbers(bFunctionCode)
                                            If ms_Col.ContainsKey(bFunctionCode.StartLine) = False Then
                                                ms_Col.Add(bFunctionCode.StartLine, bFunctionCode)
                                            End If
                                        Else
                                            ms_Col.Add(aFunctionCode.StartLine, aFunctionCode)
                                        End If

                                    Case vsCMElement.vsCMElementProperty
                                        Dim beginHeaderLine As Integer = -1
                                        Dim aProperty As CodeProperty
                                        aProperty = CType(aCodeElement1, CodeProperty)

                                        Dim tempPoint As EditPoint = aCodeElement1.StartPoint.CreateEditPoint()

                                        Dim beginLine, beginDefinitionLine As Integer

                                        beginLine = tempPoint.Line
                                        beginDefinitionLine = tempPoint.Line


                                        Try
                                            tempPoint.MoveToPoint(aProperty.GetStartPoint(vsCMPart.vsCMPartHeaderWithAttributes))
                                            beginDefinitionLine = tempPoint.Line
                                        Catch ErrMessage
                                        End Try

                                        beginHeaderLine = tempPoint.Line
                                        Try

                                            tempPoint.MoveToPoint(aProperty.GetStartPoint(vsCMPart.vsCMPartBody))
                                            beginHeaderLine = tempPoint.Line
                                        Catch ErrMessage
                                        End Try

                                        Dim aFunctionCode As New AddInModule.OutlineItem
                                        aFunctionCode.Name = aProperty.Name
                                        aFunctionCode.DefinitionStartLine = beginDefinitionLine
                                        aFunctionCode.StartLine = beginLine
                                        aFunctionCode.EndLine = aProperty.EndPoint.Line
                                        aFunctionCode.HeaderStartLine = beginHeaderLine
                                        aFunctionCode.Kind = aProperty.Kind
                                        ' The project is looked up once here and reused for
                                        ' LanguageKind.
                                        aProject = AddInModule.fnProjectOfItem(aProperty.ProjectItem)
                                        Try
                                            msIsVBNamespace = aProject.Properties.Item(ResourceLoader.Load_String_From_Text_File(33583)).Value.ToString()
                                        Catch ErrMessage
                                            msIsVBNamespace = ""
                                        End Try
                                        aFunctionCode.LanguageKind = AddInModule.fnCodeLanguage(aProject, aCodeElement1)
                                        aFunctionCode.Codeelement = aProperty

                                        If ms_Col.ContainsKey(aFunctionCode.StartLine) = True Then
                                            Dim bFunctionCode As AddInModule.OutlineItem = aFunctionCode
                                            bFunctionCode.StartLine = -1

                                            subFixCodeElementLineNumbers(bFunctionCode)

                                            If ms_Col.ContainsKey(bFunctionCode.StartLine) = False Then
                                                ms_Col.Add(bFunctionCode.StartLine, bFunctionCode)
                                            End If
                                        Else
                                            ms_Col.Add(aFunctionCode.StartLine, aFunctionCode)
                                        End If

                                    ' Variables are recognised but not recorded.
                                    Case vsCMElement.vsCMElementVariable
                                End Select
                            Catch ErrMessage
                                AddInModule.LogError(ErrMessage, methodName)

                            End Try
                        End If
                    End If
                End If

            Catch ex As Exception
                AddInModule.LogError(ex, methodName)

            End Try

        End Sub 'subRefreshPerProjectItem

        ''' <summary>
        ''' Always returns -1 and reads no code element.
        ''' </summary>
        Private Function fnCodeElementLineNumbers() As Integer

            Dim startLine As Integer = -1
            Return startLine

        End Function

        ''' <summary>
        ''' Searches the active document for the start and end lines of the element.
        ''' </summary>
        ''' <param name="anOutlineItem"></param>
        ''' <remarks></remarks>
        Private Sub subFixCodeElementLineNumbers(ByRef anOutlineItem As AddInModule.OutlineItem)
            Dim methodName As String = ""

            AddInModule.Logger.LogStatus(ResourceLoader.Load_String_From_Text_File(24782), ResourceLoader.Load_String_From_Text_File(33610), "")
            Dim textLine As String = ""
            Dim ProjectItemCodeElement As CodeElement

            Dim codeElements As CodeElements
            Dim point As EditPoint
            Try

                ' Only the active project item is searched, and only when it is an open document;
                ' otherwise StartLine keeps the -1 the caller set.
                If AddInModule.fnProjectItemIsAnOpenDoc(AddInModule.ActiveProjectItem) = True Then
                    codeElements = AddInModule.ActiveProjectItem.FileCodeModel.CodeElements
                    If codeElements Is Nothing Then
                    ElseIf codeElements.Count > 0 Then
                        Try
                            For Each ProjectItemCodeElement In codeElements
                                point = ProjectItemCodeElement.StartPoint.CreateEditPoint()
                                Dim k As Integer = ProjectItemCodeElement.EndPoint.Line
                                For i = 1 To k

                                    ' The keyword is the name of the item's vsCMElement kind, with
                                    ' a prefix from the resources removed by fnRemovePrefix.
                                    Dim kindName As String = System.Enum.GetName(GetType(vsCMElement), anOutlineItem.Kind)
                                    Dim kindPrefix As String = ResourceLoader.Load_String_From_Text_File(33661)
                                    Dim kindKeyword As String = AddInModule.fnRemovePrefix(kindName, kindPrefix)

                                    textLine = AddInModule.GetALine(point, i, -1)
                                    ' A line matches when it holds the element's name and also the
                                    ' keyword enclosed on both sides by a delimiter from the
                                    ' resources. The name test is a plain substring test, so a
                                    ' longer name that contains it also matches.
                                    If InStr(textLine, anOutlineItem.Name) > 0 And (InStr(textLine, ResourceLoader.Load_String_From_Text_File(14139) & kindKeyword & ResourceLoader.Load_String_From_Text_File(14139)) > 0) Then
                                        ' EditPoint is an interface, so tempPoint is the same
                                        ' object as point, and moving it moves point too.
                                        Dim tempPoint As EditPoint = point

                                        anOutlineItem.StartLine = i
                                        tempPoint.MoveToLineAndOffset(i, 1)
                                        For ii = i To ProjectItemCodeElement.EndPoint.Line
                                            ' GetLines(ii, ii + 1) returns line ii alone, because
                                            ' the end line is excluded.
                                            Dim testLine As String = tempPoint.GetLines(ii, ii + 1)
                                            If (testLine.Trim.StartsWith(ResourceLoader.Load_String_From_Text_File(33684) & kindKeyword)) Then
                                                ' EndLine becomes the first line from i onward whose
                                                ' trimmed text begins with a prefix from the
                                                ' resources followed by the keyword. If no such line
                                                ' is found, EndLine keeps its earlier value.
                                                anOutlineItem.EndLine = ii
                                                Exit For
                                            End If
                                        Next

                                    End If


                                Next

                            Next
                        Catch ex As Exception
                            ' Errors inside the search are shown in a message box; errors before
                            ' it are dropped by the outer handler.
                            MsgBox(ex.Message, MsgBoxStyle.MsgBoxSetForeground)
                        End Try

                    End If

                End If

            Catch ErrMessage As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Collects the code elements of one project item into the sorted list
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub ScanProjectItem( _
            ByVal aProjectItem As EnvDTE.ProjectItem, ByVal aStatusWindow As SolutionExplorerWindow)
            Dim methodName As String = ""

            ' Stored before the skip checks, so even a skipped call replaces the status window
            ' used by later walks.
            m_Status = aStatusWindow
            Try

                AddInModule.Logger.LogStatus(ResourceLoader.Load_String_From_Text_File(24782), ResourceLoader.Load_String_From_Text_File(33693), "")

                Dim members As CodeElements
                Dim subcodeElement As CodeElement

                Dim theWindow As Window
                Dim IsOpen As Boolean = False


                ' An item that is Nothing, a closed document, or the item scanned last leaves
                ' ms_Col untouched.
                If aProjectItem Is Nothing = True Then

                ElseIf AddInModule.fnProjectItemIsAnOpenDoc(aProjectItem) = False Then
                ElseIf ms_PreviousProjectItemCode <> AddInModule.MemberStorageName(aProjectItem) Then


                    ' Cleared before the walk, so entries of the previous item never mix with
                    ' those of this one.
                    ms_Col.Clear()

                    m_Status.Status = ResourceLoader.Load_String_From_Text_File(33736)


                    ' The window is closed at the end only when IsOpen is still False after this
                    ' call.
                    theWindow = AddInModule.ProjectItemOpenWindow(aProjectItem, IsOpen)

                    Try
                        members = aProjectItem.FileCodeModel.CodeElements

                        ' An item without a code model or without elements leaves the list empty
                        ' but still counts as scanned.
                        If members Is Nothing Then

                        ElseIf members.Count > 0 Then
                            Try
                                For Each subcodeElement In members
                                    subRefreshPerProjectItem(subcodeElement, aProjectItem)
                                Next
                                m_Status.OutputWindowWriteLine(String.Format(ResourceLoader.Load_String_From_Text_File(33817), ms_Col.Count))
                            Catch ErrMessage As Exception
                                AddInModule.LogError(ErrMessage, methodName)
                            End Try
                        End If


                    Catch ex As Exception

                    End Try

                    ' Recorded even when the walk above failed, since those errors are caught; the
                    ' same item is then not scanned again until another item has been scanned.
                    ms_PreviousProjectItemCode = AddInModule.MemberStorageName(aProjectItem)
                    m_Status.Status = ""
                    If IsOpen = False Then
                        If theWindow IsNot Nothing Then
                            ' Closed with vsSaveChangesNo, so unsaved changes in that window are
                            ' discarded.
                            theWindow.Close(vsSaveChanges.vsSaveChangesNo)
                        End If
                    End If

                End If
            Catch ErrMessage As Exception
                AddInModule.LogError(ErrMessage, methodName)

            End Try

        End Sub

#Region "Properties"

        ''' <summary>
        ''' Returns the live list, not a copy; the next scan of a different item clears and refills
        ''' the same object.
        ''' </summary>
        Friend ReadOnly Property Items() As SortedList

            Get

                Return ms_Col

            End Get
        End Property

#End Region
    End Class
End Namespace
