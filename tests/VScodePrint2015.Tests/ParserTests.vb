Imports Xunit

Public Class ParserTests

  ''' <summary>
  ''' Each span as its kind's letter (- code, K keyword, C comment, S string) and its text.
  ''' </summary>
  Private Shared Function Show(parser As LineParser, ParamArray lines As String()) As String()
    Return lines.Select(Function(l) String.Concat(parser.ParseLine(l).Select(Function(s) "-KCS"(s.Kind) & "[" & s.Text & "]"))).ToArray()
  End Function

  <Fact>
  Public Sub BasicParserKnowsQuoteAndRemCommentsAndDoubledQuotes()
    Assert.Equal({"K[dim]-[ s ]K[As]-[ ]K[String]-[ = ]S[""a""""b""]-[ ]C[' note]", "C[REM old]", "K[If]-[ x ]K[Then]-[ Remove()]", "K[#Region]-[ ]S[""X""]"},
                 Show(New BasicParser(), "dim s As String = ""a""""b"" ' note", "REM old", "If x Then Remove()", "#Region ""X"""))
  End Sub

  <Fact>
  Public Sub SharpParserKnowsVerbatimStringsAndBothComments()
    Assert.Equal({"K[var]-[ p = ]S[@""c:\x """"q"""" ]", "S[end""]-[; ]C[// done]", "C[/* a */]-[ ]K[int]-[ b; ]C[/* open]", "C[still */]-[ s = ]S[""a\""b""]-[;]"},
                 Show(New SharpParser(), "var p = @""c:\x """"q"""" ", "end""; // done", "/* a */ int b; /* open", "still */ s = ""a\""b"";"))
  End Sub

  <Fact>
  Public Sub CppParserKnowsPreprocessorLinesAndBlockCommentsOverLines()
    Assert.Equal({"K[#include]-[ <cstdio>]", "-[  ]K[#define]-[ N 1]", "C[/* start]", "C[   middle]", "C[end */]-[ ]K[int]-[ x;]", "K[char]-[ c = ]S['\'']-[; ]C[// q]"},
                 Show(New CppParser(), "#include <cstdio>", "  #define N 1", "/* start", "   middle", "end */ int x;", "char c = '\''; // q"))
  End Sub

  <Fact>
  Public Sub JScriptParserKnowsSingleQuotesAndTemplateStrings()
    Assert.Equal({"K[let]-[ s = ]S['it\'s']-[ + ]S[`a]", "S[b ${x}`]-[;]", "S[""x]", "-[y]"},
                 Show(New JScriptParser(), "let s = 'it\'s' + `a", "b ${x}`;", """x", "y"))
  End Sub

  <Fact>
  Public Sub CssParserKnowsAtRulesImportantAndComments()
    Assert.Equal({"K[@media]-[ print { a { color: red ]K[!important]-[; } } ]C[/* c */]"},
                 Show(New CssParser(), "@media print { a { color: red !important; } } /* c */"))
  End Sub
End Class
