' Serves localized texts from XML documents held in memory: a main document and a local one, each
' filled from a file by LoadDocument, plus an index document read by PopulateListView. Most
' lookups first select a group element by a class name and then an entry inside it by key, reading
' its text or tooltip attribute. The setters write into the same elements, and SaveDocuments
' persists the local document. ApplyTextsToControls and ApplyKindTexts walk a control tree
' recursively and put looked-up texts on the controls, while LocalizeControl handles single WPF
' controls through AddInModule.MessageCatalog. LoadDocument has to run first; until then the
' documents are empty, so lookups return their fallback values. Option Compare Text makes the =,
' <>, Like and Select Case string comparisons here ignore case, but String methods such as
' EndsWith, StartsWith and Replace are unaffected.
Option Compare Text
Option Explicit On

Imports System.Collections
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports Support
Imports WpfControls = System.Windows.Controls


Namespace VScodePrint2015
Public Class clsMessages : Implements IDisposable



#Region " Declare "
  ''' <summary>
  ''' Module name passed to AddInModule.Logger.Write as the source of each log entry written by this
  ''' class.
  ''' </summary>
  Dim sModule As String = ResourceLoader.kr(25992)
  Private pFlag As Boolean
  ''' <summary>
  ''' Backing value of LanguageCode, set from a resource string at construction and changed only
  ''' through the property setter.
  ''' </summary>
  Private pLanguageCode As String = ResourceLoader.kr(17934)
  ''' <summary>
  ''' The key (32 bytes) and IV (16 bytes) are passed to SessionFiles.CopyFile when SaveDocuments
  ''' writes the encrypted copy of the local document.
  ''' </summary>
  Private pCryptKey As Byte() = New Byte(31) {} ' placeholder: supply the key
  Private pCryptIV As Byte() = New Byte(15) {} ' placeholder: supply the IV
  ''' <summary>
  ''' Main text document. GetEntryValue, GetEntryToolTip, FindElement, GetAllEntries,
  ''' GetAttributePairs, CheckMissingControlNames and the control-tree walk read only this one, and
  ''' the bLocal=False branches of the other methods use it too.
  ''' </summary>
  Private XDMessageText As New XmlDocument
  ''' <summary>
  ''' Index document, loaded afresh by each PopulateListView call from the folder that method lists.
  ''' </summary>
  Private XDMessageIndex As New XmlDocument
  ''' <summary>
  ''' Local document, chosen wherever bLocal is True. It is the only document SaveDocuments writes
  ''' to disk, so changes made with SetEntryValue or SetEntryToolTip on the main document stay in
  ''' memory.
  ''' </summary>
  Private XDMessageTextLocal As New XmlDocument
#End Region

  Friend Sub New()
    '-----------------------------------------------------------------------
  End Sub


#Region " Public Property "

  '#######################################################################
  Friend ReadOnly Property MainDocument() As XmlDocument
    '-----------------------------------------------------------------------
    Get
      ' Returns the live document object itself, so changes a caller makes are seen by every
      ' lookup here, and a later LoadDocument reloads this same object.
      MainDocument = XDMessageText
    End Get
  End Property

  Friend ReadOnly Property SecondaryDocument() As XmlDocument
    '-----------------------------------------------------------------------
    Get
      ' The same live object that the bLocal=True branches read and write and that SaveDocuments
      ' saves.
      SecondaryDocument = XDMessageTextLocal
    End Get
  End Property

  ''' <summary>
  ''' Dictionary - Texts für Kontrollnamen - Userspezifisch 
  ''' </summary>
  ''' <param name="sKey">Key of the text</param>
  ''' <returns>Sprachtext</returns>
  Friend Function GetText(ByVal sKey As String) As String
    '-----------------------------------------------------------------------
    Return GetEntryValue(ResourceLoader.kr(23352), sKey)
  End Function

  ''' <summary>
  ''' Selects a group element of the main document by wrapping sKey in the same two resource strings
  ''' the other group lookups use. It returns Nothing when no group matches, when the selected node
  ''' is not an XmlElement, or when evaluating the built XPath throws, because every exception is
  ''' swallowed.
  ''' </summary>
  Friend Function FindElement(ByVal sKey As String, ByVal sName As String) As XmlElement
    '-----------------------------------------------------------------------
    Dim ctlEle As XmlElement = Nothing

    Try

      ctlEle = XDMessageText.SelectSingleNode(ResourceLoader.kr(23802) & sKey & ResourceLoader.kr(23873))

    Catch ex As Exception

    End Try

    Return ctlEle

  End Function

  ''' <summary>
  ''' Liefert eine Liste aller Texte in Kontroll-ID Sortierung
  ''' </summary>
  ''' <returns>XML NodeListe</returns>
  Friend Function GetAllEntries() As XmlNodeList
    '-----------------------------------------------------------------------
    Dim ctlNodeList As XmlNodeList = Nothing

    Try

      ' Returns Nothing only if SelectNodes throws; an expression that matches nothing yields an
      ' empty list instead.
      ctlNodeList = XDMessageText.SelectNodes(ResourceLoader.kr(23878))

    Catch ex As Exception

    End Try

    Return ctlNodeList

  End Function

  ''' <summary>
  ''' Setzt den Text eines Buttons
  ''' </summary>
  ''' <param name="owner">Object whose property gives the message class</param>
  ''' <param name="ctlControls">Liste der Controls</param>
  ''' <remarks>Es muss dafür gesorgt werden, dass Konstanten-Enumerator und ID in XML Daten sowie Eigenschaft Name übereinstimmen</remarks>
  Friend Overloads Sub LocalizeControls(ByVal owner As Object, ByVal ParamArray ctlControls() As Object)
    '-----------------------------------------------------------------------
    For Each ctlControl As Object In ctlControls
      ' Each argument is handled on its own. SetCaption passes its whole array, which VB binds as
      ' the ParamArray itself and not as a single element.
      LocalizeControl(owner, ctlControl)
    Next
  End Sub

  ''' <summary>
  ''' The message class comes by late binding from a property of owner. The control's Name is
  ''' the key, so the XML id must equal Name. The lookup goes through AddInModule.MessageCatalog,
  ''' not this instance. Controls of any other type are left unchanged.
  ''' </summary>
  Friend Overloads Sub LocalizeControl(ByVal owner As Object, ByVal ctlConrObj As Object)
    '-----------------------------------------------------------------------
    If TypeOf ctlConrObj Is WpfControls.Button Then
      Dim xButton As WpfControls.Button = ctlConrObj
      ' The owner property is read again for every control. If owner has no such readable
      ' property, CallByName throws and the exception reaches the caller, because nothing here
      ' catches it. The Name is trimmed before the lookup, and a missing entry yields
      ' GetEntryValue's composite fallback string, which then becomes the visible content.
      xButton.Content = AddInModule.MessageCatalog.GetTrimmedValue(CStr(CallByName(owner, ResourceLoader.kr(23937), CallType.Get)), xButton.Name)
    ElseIf TypeOf ctlConrObj Is WpfControls.CheckBox Then
      Dim xCheckBox As WpfControls.CheckBox = ctlConrObj
      xCheckBox.Content = AddInModule.MessageCatalog.GetTrimmedValue(CStr(CallByName(owner, ResourceLoader.kr(23937), CallType.Get)), xCheckBox.Name)
    ElseIf TypeOf ctlConrObj Is WpfControls.GroupBox Then
      Dim xGroupBox As WpfControls.GroupBox = ctlConrObj
      ' GroupBox displays its Header, and TextBox and TextBlock below display their Text, so those
      ' properties receive the string instead of Content.
      xGroupBox.Header = AddInModule.MessageCatalog.GetTrimmedValue(CStr(CallByName(owner, ResourceLoader.kr(23937), CallType.Get)), xGroupBox.Name)
    ElseIf TypeOf ctlConrObj Is WpfControls.Label Then
      Dim xLabel As WpfControls.Label = ctlConrObj
      xLabel.Content = AddInModule.MessageCatalog.GetTrimmedValue(CStr(CallByName(owner, ResourceLoader.kr(23937), CallType.Get)), xLabel.Name)
    ElseIf TypeOf ctlConrObj Is WpfControls.RadioButton Then
      Dim xRadioButton As WpfControls.RadioButton = ctlConrObj
      xRadioButton.Content = AddInModule.MessageCatalog.GetTrimmedValue(CStr(CallByName(owner, ResourceLoader.kr(23937), CallType.Get)), xRadioButton.Name)
    ElseIf TypeOf ctlConrObj Is WpfControls.TextBox Then
      Dim xTextBox As WpfControls.TextBox = ctlConrObj
      xTextBox.Text = AddInModule.MessageCatalog.GetTrimmedValue(CStr(CallByName(owner, ResourceLoader.kr(23937), CallType.Get)), xTextBox.Name)
    ElseIf TypeOf ctlConrObj Is WpfControls.TextBlock Then
      Dim xTextBlock As WpfControls.TextBlock = ctlConrObj
      xTextBlock.Text = AddInModule.MessageCatalog.GetTrimmedValue(CStr(CallByName(owner, ResourceLoader.kr(23937), CallType.Get)), xTextBlock.Name)
    End If
  End Sub

  ''' <summary>
  ''' Setzt dem Text für den Tooltip eines Buttons oder Benutzerkontrolle vor
  ''' </summary>
  ''' <param name="owner">Object whose property gives the message class</param>
  ''' <param name="Button">Button</param>
  ''' <remarks>Es muss dafür gesorgt werden, dass Konstanten-Enumerator und ID in XML Daten sowie Eigenschaft Name übereinstimmen</remarks>
  Friend Sub SetControlToolTip(ByVal owner As Object, ByVal Button As Object)
    '-----------------------------------------------------------------------

    Dim oButton As WpfControls.Button = Button
    ' The tooltip key is the control's Name formatted into a resource pattern, then looked up like
    ' any entry's main text under the owner's class. The cast above throws for anything that is
    ' not a WPF Button, and that exception is not caught here.
    Dim sKey As String = String.Format(ResourceLoader.kr(23946), oButton.Name)
    oButton.ToolTip = AddInModule.MessageCatalog.GetTrimmedValue(CStr(CallByName(owner, ResourceLoader.kr(23937), CallType.Get)), sKey)

  End Sub

  ''' <summary>
  ''' Liefert einen Text aus der XMl Datei der Meldungstextes in Sprache des Anwenders
  ''' </summary>
  ''' <param name="Key">Attribute</param>
  ''' <param name="Node">Element</param>
  ''' <param name="SubNode">SubElement</param>
  ''' <returns></returns>
  Friend Function GetAttributeValue(ByVal Key As String, ByVal Node As String, ByVal SubNode As String, ByVal bLocal As Boolean) As String
    '-----------------------------------------------------------------------
    Dim sText As String = ""
    ' Descends three levels: the group by Key, its child by Node, and that child's child by
    ' SubNode, then reads one attribute of the last. Any missing level exits the Try early, so the
    ' result is an empty string rather than the composite fallback that GetEntryValue returns.
    ' bLocal chooses which document the descent starts in.
    Try
      Dim eleText As XmlElement
      Dim eleControl As XmlElement
      Dim eleSpr As XmlElement
      If bLocal Then
        eleControl = XDMessageTextLocal.SelectSingleNode(ResourceLoader.kr(23802) & Key & ResourceLoader.kr(23873))
      Else
        eleControl = XDMessageText.SelectSingleNode(ResourceLoader.kr(23802) & Key & ResourceLoader.kr(23873))
      End If
      If eleControl Is Nothing Then
        Exit Try
      End If
      eleText = eleControl.SelectSingleNode(ResourceLoader.kr(23969) & Node & ResourceLoader.kr(23873))
      If eleText Is Nothing Then
        Exit Try
      End If
      eleSpr = eleText.SelectSingleNode(ResourceLoader.kr(24000) & SubNode & ResourceLoader.kr(23873))
      If eleSpr Is Nothing Then
        Exit Try
      End If
      sText = eleSpr.GetAttribute(ResourceLoader.kr(6669))
    Catch ex As Exception

    End Try
    Return sText
  End Function

  Friend Function GetElementNodes(ByVal Key As String, ByVal bLocal As Boolean) As XmlNodeList
    '-----------------------------------------------------------------------
    Dim sText As String = ""
    Dim eleControl As XmlElement
    Dim nodList As XmlNodeList = Nothing
    Try

      If bLocal Then
        eleControl = XDMessageTextLocal.SelectSingleNode(ResourceLoader.kr(23802) & Key & ResourceLoader.kr(23873))
      Else
        eleControl = XDMessageText.SelectSingleNode(ResourceLoader.kr(23802) & Key & ResourceLoader.kr(23873))
      End If


      If eleControl Is Nothing Then
        Exit Try
      End If

      ' Returns Nothing when the group is missing or an exception occurs, and otherwise a list
      ' that may be empty, so callers must test for both.
      nodList = eleControl.SelectNodes(ResourceLoader.kr(24029))


    Catch ex As Exception

    End Try
    Return nodList
  End Function

  Friend Function GetNamedNodes(ByVal Key As String, ByVal SubKey As String, ByVal bLocal As Boolean) As XmlNodeList
    '-----------------------------------------------------------------------
    Dim eleControl As XmlElement
    Dim nodList As XmlNodeList = Nothing
    Try

      If bLocal Then
        eleControl = XDMessageTextLocal.SelectSingleNode(ResourceLoader.kr(23802) & Key & ResourceLoader.kr(23873))
      Else
        eleControl = XDMessageText.SelectSingleNode(ResourceLoader.kr(23802) & Key & ResourceLoader.kr(23873))
      End If


      If eleControl Is Nothing Then
        Exit Try
      End If

      ' SubKey is placed between the child-element prefix also used by GetAttributeValue and a
      ' different closing resource string, and SelectNodes returns every match rather than one.
      nodList = eleControl.SelectNodes(ResourceLoader.kr(23969) & SubKey & ResourceLoader.kr(24048))


    Catch ex As Exception

    End Try

    Return nodList

  End Function

  ''' <summary>
  ''' Collects the names of every named control below ctlContainer, at any depth, into csList, using
  ''' the name as both key and value. Controls with an empty Name are never added, and controls
  ''' whose type name is in either list below are skipped, but the children of both are still
  ''' visited.
  ''' </summary>
  Private Sub ListAllControlNames(ByVal ctlContainer As Control, ByRef csList As SortedList)
    '-----------------------------------------------------------------------
    Dim sVal As String = ""
    Dim sID As String = ""
    Dim bCancel As Boolean
    Dim sMsg As String = ""


    Try

      ' Runs on every recursive call, so one log line is written for each visited container.
      AddInModule.Logger.Write(sModule, ResourceLoader.kr(24071), "")

      For Each ctlControl As Control In ctlContainer.Controls

        sVal = ctlControl.Name
        bCancel = False

        If sVal <> "" Then

          ' TypeName gives the runtime class name, and under Option Compare Text the match against
          ' these resource strings ignores case. These lists equal those in ApplyTextsToControls
          ' except for the last entry of the first list.
          Select Case TypeName(ctlControl)

            Case ResourceLoader.kr(24094), ResourceLoader.kr(24094), ResourceLoader.kr(24135), ResourceLoader.kr(24135),
                 ResourceLoader.kr(24162), ResourceLoader.kr(24162), ResourceLoader.kr(24211), ResourceLoader.kr(24256),
                 ResourceLoader.kr(22577), ResourceLoader.kr(22606), ResourceLoader.kr(22629), ResourceLoader.kr(22646),
                 ResourceLoader.kr(22669), ResourceLoader.kr(24299), ResourceLoader.kr(24310), ResourceLoader.kr(24333),
                 ResourceLoader.kr(24376), ResourceLoader.kr(24393), ResourceLoader.kr(24393), ResourceLoader.kr(24416),
                 ResourceLoader.kr(22684), ResourceLoader.kr(24449), ResourceLoader.kr(24468), ResourceLoader.kr(24485)
              bCancel = True
            Case ResourceLoader.kr(22699), ResourceLoader.kr(24468), ResourceLoader.kr(22726), ResourceLoader.kr(22747),
                 ResourceLoader.kr(22774), ResourceLoader.kr(22791), ResourceLoader.kr(22812), ResourceLoader.kr(22841)
              bCancel = True

          End Select

          If Not bCancel Then
            ' SortedList.Add throws on a duplicate name. The Catch passes it to AddInModule.HandleError,
            ' and the rest of this container level is skipped. Nested levels run in their own
            ' call, so a duplicate there only stops that level.
            csList.Add(sVal, sVal)
          End If

        End If

        ' Controls holds only direct children, so this recursion is what reaches controls inside
        ' nested containers.
        If ctlControl.Controls.Count > 0 Then
          ListAllControlNames(ctlControl, csList)
        End If

      Next


    Catch ex As Exception
      AddInModule.HandleError(ex, sMsg)
    End Try


  End Sub


  ''' <summary>
  ''' Reports through AppendLog the entries of group csName in the main document whose name
  ''' attribute matches no named control in ctlContainer's tree. It returns quietly when the group
  ''' is missing, and any exception ends the check without a report.
  ''' </summary>
  Private Sub CheckMissingControlNames(ByVal csName As String, ByVal ctlContainer As Control)
    '-----------------------------------------------------------------------
    Dim sVal As String = ""
    Dim sID As String = ""
    Dim lstCntExist As New SortedList
    Dim lstNamesExist As New SortedList
    Dim eleControls As XmlElement
    Dim nodControls As XmlNodeList
    Dim eleControl As XmlElement
    Dim sControlName As String

    Try

      eleControls = XDMessageText.SelectSingleNode(ResourceLoader.kr(23802) & csName & ResourceLoader.kr(23873))
      If eleControls Is Nothing = True Then
        Exit Sub
      End If

      nodControls = eleControls.SelectNodes(ResourceLoader.kr(24508))

      ' If ListAllControlNames stops a level early on a duplicate name, the controls after it at
      ' that level are not collected and their entries get reported as missing.
      Me.ListAllControlNames(ctlContainer, lstNamesExist)

      If nodControls Is Nothing Then
        Exit Sub
      End If

      For Each eleControl In nodControls

        ' GetAttribute returns an empty string for an absent attribute. Such an entry never
        ' matches, because empty names are never collected, so it is reported unless its id test
        ' passes.
        sControlName = eleControl.GetAttribute(ResourceLoader.kr(22908))
        sVal = eleControl.GetAttribute(ResourceLoader.kr(6669))
        sID = eleControl.GetAttribute(ResourceLoader.kr(24545))

        ' An entry is skipped when its name is among the collected controls or its id attribute
        ' equals the resource string compared here. The = comparison ignores case under Option
        ' Compare Text, and Or evaluates both sides.
        If lstNamesExist.Contains(sControlName) Or sID = ResourceLoader.kr(6669) Then
        Else
          AppendLog(String.Format(ResourceLoader.kr(24554), csName, sControlName))
        End If

      Next

    Catch ex As Exception

    End Try

  End Sub

  ''' <summary>
  ''' Builds a name-to-text map from the item elements under child sControlName of group csName in
  ''' the main document. Any missing level returns an empty list. A repeated item name makes
  ''' SortedList.Add throw, and the list then holds only the items read before it. Keys come back in
  ''' the SortedList's sorted order, not in document order.
  ''' </summary>
  Friend Function GetAttributePairs(ByVal csName As String, ByVal sControlName As String) As SortedList
    '-----------------------------------------------------------------------
    Dim sControlText As String = ""

    Dim lstControls As New SortedList

    Dim eleControl As XmlElement
    Dim eleControls As XmlElement
    Dim nodControls As XmlNodeList
    Dim eleItem As XmlElement
    Dim sItemName As String

    Try

      eleControls = XDMessageText.SelectSingleNode(ResourceLoader.kr(23802) & csName & ResourceLoader.kr(23873))
      If eleControls Is Nothing = True Then
        Exit Try
      End If

      eleControl = eleControls.SelectSingleNode(ResourceLoader.kr(23969) & sControlName & ResourceLoader.kr(23873))
      If eleControl Is Nothing = True Then
        Exit Try
      End If

      nodControls = eleControl.SelectNodes(ResourceLoader.kr(24627))
      If nodControls Is Nothing Then
        Exit Try
      End If

      For Each eleItem In nodControls

        sItemName = eleItem.GetAttribute(ResourceLoader.kr(22908))
        sControlText = eleItem.GetAttribute(ResourceLoader.kr(6669))
        lstControls.Add(sItemName, sControlText)

      Next

    Catch ex As Exception

    End Try

    Return lstControls

  End Function

  ''' <summary>
  ''' GetMessage, fetchLang and this GetCaption overload behave the same: each turns the CommandId
  ''' into a group name and returns GetEntryValue's text or fallback for sKey, untrimmed.
  ''' </summary>
  Friend Function GetMessage(ByVal cMsgClass As AddInModule.CommandId, ByVal sKey As String) As String
    Return GetTextForKind(cMsgClass, sKey)
  End Function

  Friend Function fetchLang(ByVal cMsgClass As AddInModule.CommandId, ByVal sKey As String) As String
    Return GetTextForKind(cMsgClass, sKey)
  End Function

  Friend Function GetCaption(ByVal cMsgClass As AddInModule.CommandId, ByVal sKey As String) As String
    Return GetTextForKind(cMsgClass, sKey)
  End Function

  ''' <summary>
  ''' Looks up sKey untrimmed in the fixed group GetText uses. XlateToolBarName below uses the same
  ''' group but trims the key first.
  ''' </summary>
  Friend Function GetCaption(ByVal sKey As String) As String
    Return GetText(sKey)
  End Function

  Friend Function XlateToolBarName(ByVal sKey As String) As String
    Return GetTrimmedText(sKey)
  End Function

  ''' <summary>
  ''' Puts the texts on controls of owner, as LocalizeControls does.
  ''' </summary>
  Friend Sub SetCaption(ByVal owner As System.Windows.Window, ByVal ParamArray controls() As Object)
    ' The window is passed as owner, so the late-bound property that LocalizeControl reads must
    ' exist on that window's class.
    LocalizeControls(owner, controls)
  End Sub

  ''' <summary>
  ''' A CommandId without a case in GetKindName gives an empty group name, so no group is found and
  ''' the composite fallback string is returned.
  ''' </summary>
  Friend Function GetTextForKind(ByVal cMsgClass As AddInModule.CommandId, ByVal sKey As String) As String
    '-----------------------------------------------------------------------
    Return GetEntryValue(GetKindName(cMsgClass), sKey)
  End Function

  ''' <summary>
  ''' Dictionary - Bearbeitung eines zeilenbezogenen XML Textes
  ''' </summary>
  ''' <param name="sMsgClass"></param>
  ''' <param name="sKey"></param>
  ''' <returns></returns>
  Friend Function GetEntryValue(ByVal sMsgClass As String, ByVal sKey As String) As String
    '-----------------------------------------------------------------------
    Dim sText As String = ""

    Try
      ' The fallback is set first: the class name, a separator, the key and a suffix, joined in
      ' that order. It is returned unchanged when the group or the entry is missing or an
      ' exception occurs, so the caller sees which class and key failed. For class A and key B the
      ' result is A, then the separator, then B, then the suffix.
      sText = sMsgClass & ResourceLoader.kr(1064) & sKey & ResourceLoader.kr(24644)
      Dim XmlSprEle As XmlElement
      Dim XmlEle As XmlElement = XDMessageText.SelectSingleNode(ResourceLoader.kr(23802) & sMsgClass & ResourceLoader.kr(23873))
      If XmlEle Is Nothing Then
        Exit Try
      End If

      XmlSprEle = XmlEle.SelectSingleNode(ResourceLoader.kr(24665) & sKey & ResourceLoader.kr(23873))

      If XmlSprEle Is Nothing Then
      Else
        ' For a found entry, the text attribute is returned with every occurrence of one resource
        ' string replaced by another. The replacement runs on each read and leaves the stored
        ' attribute unchanged. An entry without the attribute yields an empty string, not the
        ' fallback.
        sText = XmlSprEle.GetAttribute(ResourceLoader.kr(6669)).Replace(ResourceLoader.kr(24714), ResourceLoader.kr(3112))
      End If

    Catch ex As Exception

    End Try

    Return sText

  End Function

  ''' <summary>
  ''' Follows the same lookup path as GetEntryValue, including the composite fallback, but reads the
  ''' entry's tooltip attribute; the same replacement is applied.
  ''' </summary>
  Friend Function GetEntryToolTip(ByVal sMsgClass As String, ByVal sKey As String) As String
    '-----------------------------------------------------------------------
    Dim sToolTip As String = ""

    Try
      sToolTip = sMsgClass & ResourceLoader.kr(1064) & sKey & ResourceLoader.kr(24644)
      Dim eleToolTip As XmlElement
      Dim eleControl As XmlElement = XDMessageText.SelectSingleNode(ResourceLoader.kr(23802) & sMsgClass & ResourceLoader.kr(23873))
      If eleControl Is Nothing Then
        Exit Try
      End If

      eleToolTip = eleControl.SelectSingleNode(ResourceLoader.kr(24665) & sKey & ResourceLoader.kr(23873))

      If eleToolTip Is Nothing Then
      Else
        sToolTip = eleToolTip.GetAttribute(ResourceLoader.kr(24719)).Replace(ResourceLoader.kr(24714), ResourceLoader.kr(3112))
      End If

    Catch ex As Exception

    End Try

    Return sToolTip

  End Function

  ''' <summary>
  ''' Only the key is trimmed; spaces around the stored text are kept.
  ''' </summary>
  Friend Function GetTrimmedText(ByVal sKey As String) As String
    '-----------------------------------------------------------------------
    Return GetEntryValue(ResourceLoader.kr(23352), sKey.Trim())
  End Function

  Friend Function GetTrimmedEntryToolTip(ByVal sMsgClass As String, ByVal sKey As String) As String
    '-----------------------------------------------------------------------
    Return GetEntryToolTip(sMsgClass, sKey.Trim())
  End Function

  Friend Function GetTrimmedValue(ByVal sMsgClass As String, ByVal sKey As String) As String
    '-----------------------------------------------------------------------
    Return GetEntryValue(sMsgClass, sKey.Trim())
  End Function

  ''' <summary>
  ''' Returns the entry element for sKey under group sMsgClass in the document chosen by bLocal. It
  ''' returns Nothing when either level is missing, when the selected node is not an element, or
  ''' when the lookup throws.
  ''' </summary>
  Friend Function FindEntryElement(ByVal sMsgClass As String, ByVal sKey As String, ByVal bLocal As Boolean) As XmlElement
    '-----------------------------------------------------------------------
    Dim eleEntry As XmlElement = Nothing

    Try
      Dim eleControls As XmlElement
      If bLocal Then
        eleControls = XDMessageTextLocal.SelectSingleNode(ResourceLoader.kr(23802) & sMsgClass & ResourceLoader.kr(23873))
      Else
        eleControls = XDMessageText.SelectSingleNode(ResourceLoader.kr(23802) & sMsgClass & ResourceLoader.kr(23873))
      End If

      If eleControls Is Nothing Then
      Else
        eleEntry = eleControls.SelectSingleNode(ResourceLoader.kr(24665) & sKey & ResourceLoader.kr(23873))
      End If

    Catch ex As Exception

    End Try

    Return eleEntry

  End Function

  ''' <summary>
  ''' Writes sValue into the text attribute of an existing entry only. A missing group does nothing,
  ''' and a missing entry leaves eleEntry as Nothing, so SetAttribute throws and the exception is
  ''' swallowed; no element is ever created. The change lives in memory until SaveDocuments saves
  ''' the local document.
  ''' </summary>
  Friend Sub SetEntryValue(ByVal sMsgClass As String, ByVal sKey As String, ByVal sValue As String, ByVal bLocal As Boolean)
    '-----------------------------------------------------------------------
    Dim eleEntry As XmlElement = Nothing

    Try
      Dim eleControls As XmlElement
      If bLocal Then
        eleControls = XDMessageTextLocal.SelectSingleNode(ResourceLoader.kr(23802) & sMsgClass & ResourceLoader.kr(23873))
      Else
        eleControls = XDMessageText.SelectSingleNode(ResourceLoader.kr(23802) & sMsgClass & ResourceLoader.kr(23873))
      End If

      If eleControls Is Nothing Then
      Else
        eleEntry = eleControls.SelectSingleNode(ResourceLoader.kr(24665) & sKey & ResourceLoader.kr(23873))
        eleEntry.SetAttribute(ResourceLoader.kr(6669), sValue)
      End If

    Catch ex As Exception

    End Try

  End Sub

  ''' <summary>
  ''' Follows the same rules as SetEntryValue but writes the tooltip attribute that GetEntryToolTip
  ''' reads.
  ''' </summary>
  Friend Sub SetEntryToolTip(ByVal sMsgClass As String, ByVal sKey As String, ByVal sToolTip As String, ByVal bLocal As Boolean)
    '-----------------------------------------------------------------------
    Dim eleEntry As XmlElement = Nothing

    Try
      Dim eleControls As XmlElement
      If bLocal Then
        eleControls = XDMessageTextLocal.SelectSingleNode(ResourceLoader.kr(23802) & sMsgClass & ResourceLoader.kr(23873))
      Else
        eleControls = XDMessageText.SelectSingleNode(ResourceLoader.kr(23802) & sMsgClass & ResourceLoader.kr(23873))
      End If

      If eleControls Is Nothing Then
      Else
        eleEntry = eleControls.SelectSingleNode(ResourceLoader.kr(24665) & sKey & ResourceLoader.kr(23873))
        eleEntry.SetAttribute(ResourceLoader.kr(24719), sToolTip)
      End If

    Catch ex As Exception

    End Try

  End Sub

  ''' <summary>
  ''' Uses the same selection expression as CheckMissingControlNames. It returns Nothing only when
  ''' the group is missing or an exception occurs.
  ''' </summary>
  Friend Function GetEntryChildren(ByVal sMsgClass As String, ByVal bLocal As Boolean) As XmlNodeList
    '-----------------------------------------------------------------------
    Dim eleControls As XmlElement
    Dim nodControls As XmlNodeList = Nothing

    Try

      If bLocal Then
        eleControls = XDMessageTextLocal.SelectSingleNode(ResourceLoader.kr(23802) & sMsgClass & ResourceLoader.kr(23873))
      Else
        eleControls = XDMessageText.SelectSingleNode(ResourceLoader.kr(23802) & sMsgClass & ResourceLoader.kr(23873))
      End If

      If eleControls Is Nothing Then
      Else
        nodControls = eleControls.SelectNodes(ResourceLoader.kr(24508))
      End If

    Catch ex As Exception

    End Try

    Return nodControls

  End Function

  ''' <summary>
  ''' bLocal is forwarded as given. The group name comes from GetKindName, where an unmapped
  ''' CommandId gives an empty name.
  ''' </summary>
  Friend Overloads Function ApplyKindTexts(ByVal cMsgClass As AddInModule.CommandId, ByVal ctlContainer As Control, Optional ByVal bLocal As Boolean = False) As Boolean
    '-----------------------------------------------------------------------
    Return Me.ApplyTextsToControls(GetKindName(cMsgClass), ctlContainer, bLocal)
  End Function

  ''' <summary>
  ''' Maps each listed CommandId to its group name in the XML. Any value not listed falls through
  ''' and returns an empty string.
  ''' </summary>
  Private Function GetKindName(ByVal cMsgClass As AddInModule.CommandId) As String
    '-----------------------------------------------------------------------
    Dim sMsgClass As String = ""

    Select Case cMsgClass
      Case AddInModule.CommandId.clsPublikErrEn
        sMsgClass = ResourceLoader.kr(24734)
      Case AddInModule.CommandId.clsPublicMakFileEn
        sMsgClass = ResourceLoader.kr(24747)
      Case AddInModule.CommandId.clsGlobalStringsEN
        sMsgClass = ResourceLoader.kr(24782)
      Case AddInModule.CommandId.clsGlobalStringMsgEn
        sMsgClass = ResourceLoader.kr(24825)
      Case AddInModule.CommandId.frmEPTraceEn
        sMsgClass = ResourceLoader.kr(24840)
      Case AddInModule.CommandId.clsConstantsEn
        sMsgClass = ResourceLoader.kr(24869)
      Case AddInModule.CommandId.clsMessagesEn
        sMsgClass = ResourceLoader.kr(24886)
      Case AddInModule.CommandId.clsErrorHandlerEn
        sMsgClass = ResourceLoader.kr(24925)
      Case AddInModule.CommandId.EnvProviderEn
        sMsgClass = ResourceLoader.kr(24942)
      Case AddInModule.CommandId.clsErrHandlingEn
        sMsgClass = ResourceLoader.kr(24957)
      Case AddInModule.CommandId.clsTimerEn
        sMsgClass = ResourceLoader.kr(24970)
      Case AddInModule.CommandId.clsObjectEn
        sMsgClass = ResourceLoader.kr(24991)
      Case AddInModule.CommandId.clsSitePModeEn
        sMsgClass = ResourceLoader.kr(25012)
      Case AddInModule.CommandId.modPublicEn
        sMsgClass = ResourceLoader.kr(25035)
      Case AddInModule.CommandId.frmEPEnvironBOFFn
        sMsgClass = ResourceLoader.kr(25058)
      Case AddInModule.CommandId.frmEPCopyReportBOFFn
        sMsgClass = ResourceLoader.kr(25109)
      Case AddInModule.CommandId.frmEPAddReportEn
        sMsgClass = ResourceLoader.kr(25124)
      Case AddInModule.CommandId.frmEPDeleteReportEn
        sMsgClass = ResourceLoader.kr(25153)
      Case AddInModule.CommandId.frmEPComparePicturesEn
        sMsgClass = ResourceLoader.kr(25186)
    End Select

    Return sMsgClass

  End Function

  ''' <summary>
  ''' Walks every control below ctlContainer and sets its Text from the entry whose key is the
  ''' control's Name, in group sMsgClass of the main document. It returns False only when
  ''' AddInModule.IsPreviewing is True, before anything has changed. Otherwise it returns True, even
  ''' after an exception has gone to AddInModule.HandleError, which also ends the rest of that
  ''' level.
  ''' </summary>
  Friend Function ApplyTextsToControls(ByVal sMsgClass As String, ByVal ctlContainer As Control, Optional ByVal bLocal As Boolean = False) As Boolean
    '-----------------------------------------------------------------------
    Dim sValue As String = ""
    Dim sID As String = ""
    Dim sMessage As String = ""
    Dim ctlControl As Control
    Dim bInControl As Boolean = False
    Dim bExitContinue As Boolean = True
    Dim sLangLabel As String = ""

    Try

      AddInModule.Logger.Write(sModule, ResourceLoader.kr(22521), "")

      If sMsgClass = "" Then
      End If

      If AddInModule.IsPreviewing Then
        Return False
      End If

      'Controlls auslesen
      For Each ctlControl In ctlContainer.Controls

        ' Unnamed controls are neither looked up nor changed, but their children are still visited
        ' below.
        sValue = ctlControl.Name
        bInControl = False

        If sValue <> "" Then
          sLangLabel = ""

#Region " Alle benötigtenControls hier aufführen "
          ' The match ignores case under Option Compare Text. A type name listed twice, or in both
          ' lists, behaves the same as one listed once.
          Select Case TypeName(ctlControl)
            Case ResourceLoader.kr(24094), ResourceLoader.kr(24094), ResourceLoader.kr(24135), ResourceLoader.kr(24135),
                 ResourceLoader.kr(24162), ResourceLoader.kr(24162), ResourceLoader.kr(24211), ResourceLoader.kr(24256),
                 ResourceLoader.kr(22577), ResourceLoader.kr(22606), ResourceLoader.kr(22629), ResourceLoader.kr(22646),
                 ResourceLoader.kr(22669), ResourceLoader.kr(24299), ResourceLoader.kr(24310), ResourceLoader.kr(24333),
                 ResourceLoader.kr(24376), ResourceLoader.kr(24393), ResourceLoader.kr(24393), ResourceLoader.kr(24416),
                 ResourceLoader.kr(22684), ResourceLoader.kr(24449), ResourceLoader.kr(24468), ResourceLoader.kr(25225)
              bInControl = True
            Case ResourceLoader.kr(22699), ResourceLoader.kr(24468), ResourceLoader.kr(22726), ResourceLoader.kr(22747),
                 ResourceLoader.kr(22774), ResourceLoader.kr(22791), ResourceLoader.kr(22812), ResourceLoader.kr(22841)
              bInControl = True
          End Select
#End Region

          If bInControl = True Then
            'Controls, die nicht in Meldungstexte angelegt werden müssen
          Else
            ' Texts are looked up only for controls whose type is in neither list above. The
            ' others keep their text.
            sLangLabel = GetTrimmedValue(sMsgClass, sValue)
          End If

          ' This inner Try keeps an exception on one control from ending the walk over its
          ' siblings and children.
          Try
            ' A text ending with this marker counts as missing. The control is cleared, and when
            ' AddInModule.IsDebugMode() returns True the miss is logged together with the control's old
            ' text.
            If sLangLabel.EndsWith(ResourceLoader.kr(25246)) Then
              If AddInModule.IsDebugMode() AndAlso Not bInControl Then
                ' The log entry is written before the clear on the next line, so it still records
                ' the control's old text.
                AppendLog(String.Format(ResourceLoader.kr(25265), Now, sMsgClass, sValue, TypeName(ctlControl), ctlControl.Text))
              End If
              ctlControl.Text = ""
            Else
              If AddInModule.IsDebugMode() AndAlso Not bInControl Then
              End If
              If Not bInControl Then ctlControl.Text = sLangLabel
            End If
          Catch
          End Try

        End If

        ' Container rekursiv überprüfen.
        If ctlControl.Controls.Count > 0 Then
          ' Recurses into any control that has children, named or not; the return value of the
          ' nested call is ignored.
          Me.ApplyTextsToControls(sMsgClass, ctlControl, True)
        End If
      Next

    Catch ex As Exception
      AddInModule.HandleError(ex, sMessage)
    End Try

    Return bExitContinue

  End Function


  ''' <summary>
  ''' Appends one line to a file in the user's temp folder named after the assembly; File.AppendText
  ''' creates the file when it is missing. The writer is closed in Finally on every path, so the
  ''' file is not held open between calls. Write errors are ignored.
  ''' </summary>
  Friend Sub AppendLog(ByVal msg As String)
    '-----------------------------------------------------------------------
    Dim sw As StreamWriter = Nothing
    Try
      sw = File.AppendText(Path.Combine(Path.GetTempPath(), String.Concat(My.Application.Info.AssemblyName, ".txt")))
      sw.WriteLine(msg)
      sw.Flush()
    Catch ex As Exception
    Finally
      If Not sw Is Nothing Then
        sw.Close()
      End If

    End Try
  End Sub

#End Region

#Region " Private Methods "
  Friend Function LoadDocument(ByVal sDomain As String, ByVal bLocal As Boolean) As Boolean
    '-----------------------------------------------------------------------
    Dim sFilename As String = ""

    Try

      ' The file name comes from a resource pattern with sDomain placed into it.
      sFilename = Path.Combine(AddInModule.GetAppFolder(), String.Format(ResourceLoader.kr(25438), sDomain))
      If AddInModule.IsDebugMode() Then
        ' When AddInModule.IsDebugMode() returns True, this path replaces the one built from
        ' AddInModule.GetAppFolder().
        sFilename = Path.Combine(AddInModule.AppFolderPath(), String.Format(ResourceLoader.kr(25467), sDomain))
      End If

      ' A missing file shows a critical message box and returns False without touching either
      ' document, so any content loaded earlier stays in use.
      If Not File.Exists(sFilename) Then
        MsgBox(ResourceLoader.kr(25482) & sFilename & ResourceLoader.kr(25521),
               MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground)
        LoadDocument = False
        Exit Function
      Else
        ' bLocal picks the document to load, and Load replaces its whole content.
        If bLocal Then
          XDMessageTextLocal.Load(sFilename)
        Else
          XDMessageText.Load(sFilename)
        End If
      End If

    Catch ex As Exception
      ' A file that exists but fails to load, such as one with malformed XML, also shows a message
      ' box, this time with the error text, and returns False.
      Dim msg As MsgBoxResult = MsgBox(ResourceLoader.kr(25556) & sFilename & ResourceLoader.kr(25627) & Err.Description,
                                      MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground)
      LoadDocument = False
      Exit Function
    End Try

    ' True is reached only after Load has succeeded.
    LoadDocument = True

  End Function

  ''' <summary>
  ''' Returns sKey unchanged unless it starts with one marker and ends with another. In that case
  ''' both markers are removed and the remainder is looked up in GetText's group. For example, a key
  ''' made of the start marker, Title and the end marker returns the text for Title.
  ''' </summary>
  Friend Function ResolveKey(ByVal sKey As String) As String
    '-----------------------------------------------------------------------
    Dim sInnerKey As String
    Dim sResult As String = sKey

    If sKey.StartsWith(ResourceLoader.kr(23044)) And sKey.EndsWith(ResourceLoader.kr(23047)) Then
      ' Replace removes every occurrence of both markers, including any inside the key, not just
      ' the two at its ends. StartsWith and EndsWith above are String methods, so Option Compare
      ' Text does not make them ignore case.
      sInnerKey = sKey.Replace(ResourceLoader.kr(23044), "").Replace(ResourceLoader.kr(23047), "")
      sResult = GetText(sInnerKey)
    End If

    Return sResult

  End Function

  ''' <summary>
  ''' Saves the local document as plain XML under one folder below the application directory, then
  ''' has SessionFiles.CopyFile write an encrypted copy under another folder. Both files are named
  ''' from sDomain. The save must come first so the copy gets the current content.
  ''' </summary>
  Friend Sub SaveDocuments(ByVal sDomain As String)
    '-----------------------------------------------------------------------
    Dim sTarget As String = ""
    Dim sSource As String = ""

    Try
      sTarget = Path.Combine(String.Concat(My.Application.Info.DirectoryPath, ResourceLoader.kr(25648)), String.Concat(sDomain, ResourceLoader.kr(25681)))
      sSource = Path.Combine(String.Concat(My.Application.Info.DirectoryPath, ResourceLoader.kr(25692)), String.Concat(sDomain, ResourceLoader.kr(19489)))
      XDMessageTextLocal.Save(sSource)
      SessionFiles.CopyFile(sSource, sTarget, pCryptKey, pCryptIV, SessionFiles.CopyKind.Encrypted)
    Catch ex As Exception
      ' The message names the target path even when the failure came from saving the source file.
      Dim msg As MsgBoxResult = MsgBox(ResourceLoader.kr(25723) & sTarget & ResourceLoader.kr(25627) & Err.Description,
                                      MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground)
    End Try

  End Sub

  ''' <summary>
  ''' Loads the index document from a fixed folder below the application directory, then matches the
  ''' folder's files to index entries by file name without extension. With bAll False, the matched
  ''' entries are added to lvItems in sorted key order. With bAll True, the index entries whose key
  ''' no file matched are added instead, in document order. Items are appended, so a caller that
  ''' wants a fresh list must clear lvItems first.
  ''' </summary>
  Friend Sub PopulateListView(ByVal lvItems As ListView, ByVal bAll As Boolean)
    '-----------------------------------------------------------------------
    Dim sFolder As String = Path.Combine(String.Concat(My.Application.Info.DirectoryPath, ResourceLoader.kr(25794)), ResourceLoader.kr(25809))
    Dim diFolder As New DirectoryInfo(sFolder)
    Dim fiFile As FileInfo
    Dim eleEntry As XmlElement
    Dim lviItem As ListViewItem
    Dim lstFound As New SortedList
    Dim sBaseName As String
    Dim iCount As Integer
    Dim sImageKey As String
    Dim sEntryKey As String
    Dim sFoundImageKey As String

    Try
      XDMessageIndex.Load(Path.Combine(sFolder, ResourceLoader.kr(25826)))

      For Each fiFile In diFolder.GetFiles(ResourceLoader.kr(25853))
        ' The Like test repeats the GetFiles pattern, and under Option Compare Text it ignores
        ' case.
        If fiFile.Name Like ResourceLoader.kr(25853) Then
          sBaseName = fiFile.Name
          ' Replace removes every occurrence of the extension text in the name, not only the
          ' trailing one.
          sBaseName = sBaseName.Replace(fiFile.Extension, "").Trim()
          eleEntry = XDMessageIndex.SelectSingleNode(String.Concat(ResourceLoader.kr(25866), sBaseName, ResourceLoader.kr(23873)))
          If eleEntry IsNot Nothing Then
            ' SortedList.Add throws on a duplicate key. The outer Catch then reports it and ends
            ' the whole listing, so nothing is added to the list view.
            lstFound.Add(eleEntry.GetAttribute(ResourceLoader.kr(25925)), eleEntry)
          End If
        End If
      Next

      If bAll Then
        iCount = 1
        For Each eleEntry In XDMessageIndex.SelectNodes(ResourceLoader.kr(25940))
          sEntryKey = eleEntry.GetAttribute(ResourceLoader.kr(25925))
          ' Membership is decided by the key attribute, the same one used as the SortedList key
          ' above.
          If Not lstFound.ContainsKey(eleEntry.GetAttribute(ResourceLoader.kr(25925))) Then
            sImageKey = eleEntry.GetAttribute(ResourceLoader.kr(25977))
            ' If adding one entry fails, its image key is written to the console and the loop
            ' moves on to the next entry.
            Try
              lviItem = lvItems.Items.Add(eleEntry.GetAttribute(ResourceLoader.kr(25925)), eleEntry.GetAttribute(ResourceLoader.kr(4754)), sImageKey)
            Catch ex As Exception
              Console.WriteLine(String.Concat(sImageKey, ResourceLoader.kr(24644)))
            End Try
          End If
          iCount += 1
        Next
      Else
        For Each sKey As String In lstFound.Keys
          eleEntry = lstFound(sKey)
          sFoundImageKey = eleEntry.GetAttribute(ResourceLoader.kr(25977))
          lviItem = lvItems.Items.Add(sKey, eleEntry.GetAttribute(ResourceLoader.kr(4754)), sFoundImageKey)
        Next
      End If

    Catch ex As Exception
      ' Any other exception, including a missing index file or folder, goes to
      ' AddInModule.HandleError and leaves lvItems with whatever was added so far.
      AddInModule.HandleError(ex, "")
    End Try

  End Sub
  '#######################################################################

#End Region


#Region " Properties "

  ''' <summary>
  ''' The setter stores any value without checks, including Nothing or an empty string.
  ''' </summary>
  Friend Property LanguageCode() As String
    Get
      Return pLanguageCode
    End Get
    Set(value As String)
      pLanguageCode = value
    End Set
  End Property


#Region " IDisposable Support "
  Private disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    ' Only releases the references to the three documents. After Dispose, methods that reach a
    ' document hit Nothing; most of them swallow the resulting exception and return their empty or
    ' fallback results.
    If Not Me.disposedValue Then
      If disposing Then
        XDMessageText = Nothing
        XDMessageIndex = Nothing
        XDMessageTextLocal = Nothing
      End If
    End If
    ' Set even when disposing is False, so any later call does nothing.
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Friend Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

#End Region

End Class
End Namespace
