/*
 * Holds one outlining region as plain data: its start and end as a line number plus a character
 * offset within that line, whether it is expanded, and its banner and hover text.
 * GetOutlinedRegions and GetCollapsedRegions build one per region and key it by StartLine in a
 * SortedList.
 */
using System.ComponentModel.Composition;

using EnvDTE;
using EnvDTE80;

using Microsoft.VisualStudio.ComponentModelHost;
using Microsoft.VisualStudio.Editor;
using Microsoft.VisualStudio.Shell.Interop;
using Microsoft.VisualStudio.TextManager.Interop;

using Microsoft.VisualStudio.Text;
using Microsoft.VisualStudio.Text.Editor;
using Microsoft.VisualStudio.Text.Outlining;

namespace BelveNex.Outlines
{
    public class Outline
    {
        private int _StartLine;
        /// <summary>
        /// Characters from the start of StartLine to the region start; a region at position 42 on a
        /// line starting at 40 gives 2.
        /// </summary>
        private int _StartLineOffset;
        private int _EndLine;
        private int _EndLineOffset;
        private bool _IsExpanded;
        /// <summary>
        /// Neither region reader sets this, so it stays false for their outlines.
        /// </summary>
        private bool _IsEditorControlled;
        private string _SpanText;
        private string _BannerText;

        /// <summary>
        /// GetCollapsedRegions sets this and _endRow to -1.
        /// </summary>
        private int _startRow;
        private int _endRow;

        /// <summary>
        /// Leaves BannerText and SpanText null until assigned.
        /// </summary>
        public Outline() { }

        public Outline(
            int StartLine, int StartLineOffset, int EndLine, int EndLineOffset,
            bool IsExpanded, bool IsEditorControlled, string SpanText
        )
        {
            _StartLine = StartLine;
            _StartLineOffset = StartLineOffset;
            _EndLine = EndLine;
            _EndLineOffset = EndLineOffset;
            _IsExpanded = IsExpanded;
            _IsEditorControlled = IsEditorControlled;
            _SpanText = SpanText;
        }
        public int StartLine { get { return _StartLine; } set { _StartLine = value; } }
        public int StartLineOffset { get { return _StartLineOffset; } set { _StartLineOffset = value; } }
        public int EndLine { get { return _EndLine; } set { _EndLine = value; } }
        public int EndLineOffset { get { return _EndLineOffset; } set { _EndLineOffset = value; } }
        public bool IsExpanded { get { return _IsExpanded; } set { _IsExpanded = value; } }
        public bool IsEditorControlled { get { return _IsEditorControlled; } set { _IsEditorControlled = value; } }
        public string BannerText { get { return _BannerText; } set { _BannerText = value; } }
        public string SpanText { get { return _SpanText; } set { _SpanText = value; } }
        /// <summary>
        /// Throws while BannerText is null, which the constructor with arguments never sets.
        /// </summary>
        public int BannerTextLength { get { return _BannerText.Length; } }
        public int SpanTextLength { get { return _SpanText.Length; } }
        /// <summary>
        /// Reads and writes the same field as IsExpanded, inverted, so the two always disagree.
        /// </summary>
        public bool IsCollapsed { get { return !IsExpanded; } set { _IsExpanded = !value; } }
        /// <summary>
        /// Document line index corresonding to Outline.StartLine
        /// </summary>
        public int StartRow { get { return _startRow; } set { _startRow = value; } }
        /// <summary>
        /// Document line index corresponding to Outline.EndLine
        /// </summary>
        public int EndRow { get { return _endRow; } set { _endRow = value; } }
    }
}
