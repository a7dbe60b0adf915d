/*
 * Holds the position, text and expanded state of one outlined region as plain get/set properties
 * with no validation, so any values, including negative or reversed positions, are stored as
 * given. Outlines fills one instance per region, with 1-based line numbers and 0-based column
 * offsets, and files it in a list under its start line.
 */
namespace BelveNex.Outlines
{
    // Represents the properties associated with each outlined region 
    // in a document
    public class Outline
    {
        /// <summary>
        /// Line numbers as filled by Outlines are 1-based; the matching offsets are 0-based
        /// character columns within those lines.
        /// </summary>
        private int _StartLine;
        private int _StartLineOffset;
        private int _EndLine;
        private int _EndLineOffset;
        private bool _IsExpanded;
        private bool _IsEditorControlled;
        private string _SpanText;
        private string _BannerText;
        /// <summary>
        /// Row fields are separate from the line fields; Outlines sets both to -1 for collapsed
        /// regions and leaves them at 0 for regions read from the full list.
        /// </summary>
        private int _startRow;
        private int _endRow;

        public Outline()
        {
        }

        /// <summary>
        /// Leaves BannerText null and both rows at 0, so BannerTextLength throws until BannerText
        /// is assigned.
        /// </summary>
        public Outline(int StartLine, int StartLineOffset,
                       int EndLine, int EndLineOffset, bool IsExpanded,
                       bool IsEditorControlled, string SpanText)
        {
            _StartLine = StartLine;
            _StartLineOffset = StartLineOffset;
            _EndLine = EndLine;
            _EndLineOffset = EndLineOffset;
            _IsExpanded = IsExpanded;
            _IsEditorControlled = IsEditorControlled;
            _SpanText = SpanText;
        }

        public int StartLine
        {
            get
            {
                return _StartLine;
            }
            set
            {
                _StartLine = value;
            }
        }
        public int StartLineOffset
        {
            get
            {
                return _StartLineOffset;
            }
            set
            {
                _StartLineOffset = value;
            }
        }
        public int EndLine
        {
            get
            {
                return _EndLine;
            }
            set
            {
                _EndLine = value;
            }
        }
        public int EndLineOffset
        {
            get
            {
                return _EndLineOffset;
            }
            set
            {
                _EndLineOffset = value;
            }
        }
        public bool IsExpanded
        {
            get
            {
                return _IsExpanded;
            }
            set
            {
                _IsExpanded = value;
            }
        }
        public bool IsEditorControlled
        {
            get
            {
                return _IsEditorControlled;
            }
            set
            {
                _IsEditorControlled = value;
            }
        }
        public string BannerText
        {
            get
            {
                return _BannerText;
            }
            set
            {
                _BannerText = value;
            }
        }
        public string SpanText
        {
            get
            {
                return _SpanText;
            }
            set
            {
                _SpanText = value;
            }
        }
        /// <summary>
        /// Reads the field directly, so a null BannerText throws NullReferenceException rather than
        /// returning 0; SpanTextLength below behaves the same way for SpanText.
        /// </summary>
        public int BannerTextLength
        {
            get
            {
                return _BannerText.Length;
            }
        }
        public int SpanTextLength
        {
            get
            {
                return _SpanText.Length;
            }
        }

        /// <summary>
        /// Shares the single expanded field rather than storing its own flag, so setting
        /// IsCollapsed to true has the same effect as setting IsExpanded to false.
        /// </summary>
        public bool IsCollapsed
        {
            get
            {
                return ! IsExpanded;
            }
            set
            {
                _IsExpanded = ! value;
            }
        }

        public int StartRow
        { get { return _startRow; } set { _startRow = value; } }

        public int EndRow
        { get { return _endRow; } set { _endRow = value; } }
    }
}
