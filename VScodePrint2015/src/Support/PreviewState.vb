' Holds fields for a print preview: an S1PrintDocument, a RenderToc, two wpfTreeview controls and
' a C1Anchor, plus a class name read from the resources.
Imports BelveNex.PrintPreview
Imports C1.C1Preview

Namespace Support
    Friend Class PreviewState

        Private Const mfConvertPixels72 As Double = 720.0

        Private msClass As String = ResourceLoader.Load_String_From_Text_File(24734)

        Private docPrint As S1PrintDocument
        Private tocPrint As RenderToc

        Private memberTreeview As BelveNex.Controls.wpfTreeview

        Private methodTreeview As BelveNex.Controls.wpfTreeview
        Private m_ArrowButton As C1Anchor = Nothing


    End Class
End Namespace
