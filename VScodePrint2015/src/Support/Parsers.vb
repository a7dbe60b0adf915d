Namespace Support

  ''' <summary>
  ''' Splits lines of code into keyword, comment, string and plain code spans, by the rules its
  ''' language sets; a block comment or a string that goes on past the end of a line carries over
  ''' to the next line.
  ''' </summary>
  Friend MustInherit Class LineParser
    Protected Keywords As HashSet(Of String)
    Protected LineComment As String = ""
    ''' <summary>A word that makes the rest of the line a comment.</summary>
    Protected CommentWord As String = ""
    Protected BlockOpen As String = ""
    Protected BlockClose As String = ""
    Protected Quotes As String = ""
    ''' <summary>The quotes whose strings may go on over line ends.</summary>
    Protected MultiLineQuotes As String = ""
    ''' <summary>A quote inside a string is written twice; otherwise a backslash escapes.</summary>
    Protected DoubledQuotes As Boolean
    ''' <summary>The mark before a quote that opens a string of doubled quotes over lines.</summary>
    Protected VerbatimPrefix As String = ""
    ''' <summary>Starts a directive line; the directive word is a keyword.</summary>
    Protected DirectivePrefix As String = ""
    Protected WordChars As String = "_"

    Private mClose As String
    Private mKind As BelveNex.PrintPreview.enSpanKind
    Private mDoubled As Boolean

    Protected Sub New(keywordList As String, ignoreCase As Boolean)
      Keywords = New HashSet(Of String)(keywordList.Split(" "c), If(ignoreCase, StringComparer.OrdinalIgnoreCase, StringComparer.Ordinal))
    End Sub

    Friend Function ParseLine(line As String) As BelveNex.PrintPreview.clsCodeSpan()
      Dim spans As New List(Of BelveNex.PrintPreview.clsCodeSpan)
      Dim i As Integer = 0
      If mClose IsNot Nothing Then i = CloseOpen(line, 0, 0, spans)
      Do While i < line.Length
        Dim c As Char = line(i)
        If LineComment <> "" AndAlso String.CompareOrdinal(line, i, LineComment, 0, LineComment.Length) = 0 Then
          Add(spans, line.Substring(i), BelveNex.PrintPreview.enSpanKind.Comment)
          Exit Do
        ElseIf BlockOpen <> "" AndAlso String.CompareOrdinal(line, i, BlockOpen, 0, BlockOpen.Length) = 0 Then
          Open(BlockClose, BelveNex.PrintPreview.enSpanKind.Comment, False)
          i = CloseOpen(line, i, BlockOpen.Length, spans)
        ElseIf VerbatimPrefix <> "" AndAlso String.CompareOrdinal(line, i, VerbatimPrefix & """", 0, VerbatimPrefix.Length + 1) = 0 Then
          Open("""", BelveNex.PrintPreview.enSpanKind.String, True)
          i = CloseOpen(line, i, VerbatimPrefix.Length + 1, spans)
        ElseIf Quotes.IndexOf(c) >= 0 Then
          Open(c, BelveNex.PrintPreview.enSpanKind.String, DoubledQuotes)
          i = CloseOpen(line, i, 1, spans)
          If MultiLineQuotes.IndexOf(c) < 0 Then mClose = Nothing
        ElseIf DirectivePrefix <> "" AndAlso String.CompareOrdinal(line, i, DirectivePrefix, 0, DirectivePrefix.Length) = 0 AndAlso line.Substring(0, i).Trim() = "" Then
          Dim j As Integer = i + DirectivePrefix.Length
          Do While j < line.Length AndAlso Char.IsLetter(line(j))
            j += 1
          Loop
          Add(spans, line.Substring(i, j - i), BelveNex.PrintPreview.enSpanKind.Keyword)
          i = j
        ElseIf Char.IsLetter(c) OrElse WordChars.IndexOf(c) >= 0 Then
          Dim j As Integer = i + 1
          Do While j < line.Length AndAlso (Char.IsLetterOrDigit(line(j)) OrElse WordChars.IndexOf(line(j)) >= 0)
            j += 1
          Loop
          Dim word As String = line.Substring(i, j - i)
          If CommentWord <> "" AndAlso String.Equals(word, CommentWord, StringComparison.OrdinalIgnoreCase) Then
            Add(spans, line.Substring(i), BelveNex.PrintPreview.enSpanKind.Comment)
            Exit Do
          End If
          Add(spans, word, If(Keywords.Contains(word), BelveNex.PrintPreview.enSpanKind.Keyword, BelveNex.PrintPreview.enSpanKind.Code))
          i = j
        Else
          Add(spans, c, BelveNex.PrintPreview.enSpanKind.Code)
          i += 1
        End If
      Loop
      Return spans.ToArray()
    End Function

    Private Sub Open(close As String, kind As BelveNex.PrintPreview.enSpanKind, doubled As Boolean)
      mClose = close
      mKind = kind
      mDoubled = doubled
    End Sub

    ''' <summary>
    ''' Adds the open comment or string from start to its close, or to the line's end when it does
    ''' not close on this line; returns where parsing goes on.
    ''' </summary>
    Private Function CloseOpen(line As String, start As Integer, skip As Integer, spans As List(Of BelveNex.PrintPreview.clsCodeSpan)) As Integer
      Dim k As Integer = start + skip
      Do While k < line.Length
        If Not mDoubled AndAlso mKind = BelveNex.PrintPreview.enSpanKind.String AndAlso line(k) = "\"c Then
          k += 2
        ElseIf String.CompareOrdinal(line, k, mClose, 0, mClose.Length) = 0 Then
          If mDoubled AndAlso String.CompareOrdinal(line, k + mClose.Length, mClose, 0, mClose.Length) = 0 Then
            k += 2 * mClose.Length
          Else
            k += mClose.Length
            Add(spans, line.Substring(start, k - start), mKind)
            mClose = Nothing
            Return k
          End If
        Else
          k += 1
        End If
      Loop
      Add(spans, line.Substring(start), mKind)
      Return line.Length
    End Function

    Private Shared Sub Add(spans As List(Of BelveNex.PrintPreview.clsCodeSpan), text As String, kind As BelveNex.PrintPreview.enSpanKind)
      If text = "" Then Return
      If spans.Count > 0 AndAlso spans(spans.Count - 1).Kind = kind Then
        spans(spans.Count - 1).Text &= text
      Else
        spans.Add(New BelveNex.PrintPreview.clsCodeSpan(text, kind))
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Visual Basic: ' and REM comments, "" inside strings, # directives.
  ''' </summary>
  Friend Class BasicParser
    Inherits LineParser

    Friend Sub New()
      MyBase.New("AddHandler AddressOf Alias And AndAlso As Boolean ByRef Byte ByVal Call Case Catch CBool CByte CChar CDate CDbl CDec Char CInt Class CLng CObj Const Continue CSByte CShort CSng CStr CType CUInt CULng CUShort Date Decimal Declare Default Delegate Dim DirectCast Do Double Each Else ElseIf End Enum Erase Error Event Exit False Finally For Friend Function Get GetType Global GoTo Handles If Implements Imports In Inherits Integer Interface Is IsNot Let Lib Like Long Loop Me Mod Module MustInherit MustOverride MyBase MyClass NameOf Namespace Narrowing New Next Not Nothing NotInheritable NotOverridable Object Of On Operator Option Optional Or OrElse Overloads Overridable Overrides ParamArray Partial Private Property Protected Public RaiseEvent ReadOnly ReDim RemoveHandler Resume Return SByte Select Set Shadows Shared Short Single Static Step Stop String Structure Sub SyncLock Then Throw To True Try TryCast TypeOf UInteger ULong UShort Using When While Widening With WithEvents WriteOnly Xor", True)
      LineComment = "'"
      CommentWord = "REM"
      Quotes = """"
      DoubledQuotes = True
      DirectivePrefix = "#"
    End Sub
  End Class

  ''' <summary>
  ''' C and C++: // and /* */ comments, "" and '' with backslash escapes, preprocessor lines.
  ''' </summary>
  Friend Class CppParser
    Inherits LineParser

    Friend Sub New()
      MyBase.New("alignas alignof asm auto bool break case catch char char16_t char32_t class const constexpr const_cast continue decltype default delete do double dynamic_cast else enum explicit export extern false float for friend goto if inline int long mutable namespace new noexcept nullptr operator private protected public register reinterpret_cast return short signed sizeof static static_assert static_cast struct switch template this thread_local throw true try typedef typeid typename union unsigned using virtual void volatile wchar_t while", False)
      LineComment = "//"
      BlockOpen = "/*"
      BlockClose = "*/"
      Quotes = """'"
      DirectivePrefix = "#"
    End Sub
  End Class

  ''' <summary>
  ''' C#: as C++, with verbatim @"..." strings.
  ''' </summary>
  Friend Class SharpParser
    Inherits LineParser

    Friend Sub New()
      MyBase.New("abstract as async await base bool break byte case catch char checked class const continue decimal default delegate do double else enum event explicit extern false finally fixed float for foreach get goto if implicit in int interface internal is lock long namespace new null object operator out override params partial private protected public readonly ref return sbyte sealed set short sizeof stackalloc static string struct switch this throw true try typeof uint ulong unchecked unsafe ushort using value var virtual void volatile where while yield", False)
      LineComment = "//"
      BlockOpen = "/*"
      BlockClose = "*/"
      Quotes = """'"
      VerbatimPrefix = "@"
      DirectivePrefix = "#"
    End Sub
  End Class

  ''' <summary>
  ''' JavaScript and TypeScript: // and /* */ comments, "" '' and `` strings, the last over lines.
  ''' </summary>
  Friend Class JScriptParser
    Inherits LineParser

    Friend Sub New()
      MyBase.New("abstract any async await boolean break case catch class const constructor continue debugger declare default delete do else enum export extends false finally for from function get if implements import in instanceof interface let new null number of private protected public readonly return set static string super switch this throw true try type typeof undefined var void while with yield", False)
      LineComment = "//"
      BlockOpen = "/*"
      BlockClose = "*/"
      Quotes = """'`"
      MultiLineQuotes = "`"
      WordChars = "_$"
    End Sub
  End Class

  ''' <summary>
  ''' CSS: /* */ comments, "" and '' strings; at-rules and !important are the keywords.
  ''' </summary>
  Friend Class CssParser
    Inherits LineParser

    Friend Sub New()
      MyBase.New("@charset @font-face @import @keyframes @media @namespace @page @supports !important", True)
      BlockOpen = "/*"
      BlockClose = "*/"
      Quotes = """'"
      WordChars = "_-@!"
    End Sub
  End Class

  Friend Class ParseContext

    ''' <summary>
    ''' The kinds of text the font map has a row for.
    ''' </summary>
    Friend Enum ContextKind
      __Standard
      __Kapitel
      __Titel
      __Vorbemerkungen_Gang
      __Überschrift1
      __Überschrift2
      __Tabelle_Titel
      __Überschrift3
      __Überschrift4
      __Überschrift5
      __Überschrift6
      __Überschrift7
      __Überschrift8
      __Meldung
      __Legend20
      __FormularNumerical
      __Status
      __Fortsetzung
      __Formular
      __Seitenzahl
      __Seitenzahl_Einzug
    End Enum

    ''' <summary>
    ''' The values 0 to 8 are the codes of the options window's preview-language list.
    ''' CPlusCPlus and CPlusPlus are one language.
    ''' </summary>
    Friend Enum ContextStyle
      VbNet = 0
      PHP = 1
      PlainText = 2
      CPlusPlus = 3
      CPlusCPlus = 3
      Python = 5
      JavaScript = 6
      CSharp = 7
      TypeScript = 8
      [Default] = 9
      autoColor = 10
      VisualBasic = 0
      VBScript = 12
      FSharp = 13
      Aspx = 14
      Html = 15
    End Enum

  End Class

End Namespace
