/*
 * Wraps text to a pixel width for a TextBlock, breaking lines at spaces and at '|' marks placed
 * inside words; the marks are removed, and a break at a mark gets a hyphen. Hyphenate walks the
 * text one fragment at a time: IdentifyNextBreakpoint finds the nearer space or mark,
 * IsAppendalValid measures the current line plus that fragment in the TextBlock's font, and the
 * result either appends the fragment or ends the line first. Progress is kept in fields (remaining
 * text, current line, output), which Init resets at the start of each call.
 */
using System.Text;
using System.Windows.Controls;
using System.Windows.Media;

namespace WPSCommon.Util.Localization
{
    public class Hyphenator
    {
        /// <summary>
        /// Result of measuring the next fragment: it fits on the current line, it fits only on a
        /// fresh line, or it is wider than a whole line by itself.
        /// </summary>
        private enum AppendalValidState
        {
            SHORT_ENOUGH, TOO_LONG, WAY_TOO_LONG
        }

        /// <summary>
        /// WS is a space, TAG is a '|' mark, and NONE means neither remains in the text.
        /// </summary>
        private enum BreakpointType
        {
            WS, TAG, NONE
        }
        private readonly TextBlock textBlock;
        private readonly string tag = "|";
        private readonly string ws = " ";
        /// <summary>
        /// Text not yet consumed; each appended fragment is cut from its front.
        /// </summary>
        private string annotatedSource;
        private StringBuilder currLine = new StringBuilder();
        /// <summary>
        /// Position of the next breakpoint in annotatedSource, or -1 when there is none.
        /// </summary>
        private int idx = 0;
        private double maxWidth;
        private BreakpointType nextBreakpointType = BreakpointType.WS;
        private StringBuilder sb = new StringBuilder();
        /// <summary>
        /// True when the last fragment ended at a '|' mark, so a break before the next fragment
        /// falls inside a word and needs a hyphen.
        /// </summary>
        private bool withinWord = false;

        public Hyphenator(TextBlock textBlock, double maxWidth)
        {
            this.textBlock = textBlock;
            // Width for "- " is reserved so a hyphen always fits: with maxWidth 200 and "- "
            // measuring 8, lines get 192.
            this.maxWidth = maxWidth - MeasureStringWidth("- ");
        }

        /// <summary>
        ///     Fragment appendable.
        /// </summary>
        /// <example>currLine + fragment &lt; maxWidth</example>
        private AppendalValidState IsAppendalValid
        {
            get
            {
                // With no breakpoint left, the rest of the text is one unbreakable piece and is
                // measured whole.
                string fragment = nextBreakpointType == BreakpointType.NONE
                    ? annotatedSource
                    : annotatedSource.Substring(0, idx);

                // The fragment excludes the breakpoint character, so a trailing space does not
                // count toward the width.
                if (MeasureStringWidth(currLine.ToString() + fragment) < maxWidth)
                    return AppendalValidState.SHORT_ENOUGH;

                // A fragment wider than a whole line is appended anyway.
                if (MeasureStringWidth(fragment) >= maxWidth)
                    return AppendalValidState.WAY_TOO_LONG;

                return AppendalValidState.TOO_LONG;
            }
        }

        private bool IsTextLeft
        {
            get { return annotatedSource.Length > 0; }
        }


        public string Hyphenate(string annotatedText)
        {
            // Text without any '|' mark is returned as is, with no wrapping at all.
            if (!annotatedText.Contains(tag))
            {
                return annotatedText;
            }

            Init(annotatedText);

            // Each pass either consumes a fragment or ends the line; after a line break the
            // current line is empty, so retrying the same fragment gives SHORT_ENOUGH or
            // WAY_TOO_LONG, and the loop always progresses.
            while (IsTextLeft)
            {
                IdentifyNextBreakpoint();

                switch (IsAppendalValid)
                {
                    case AppendalValidState.SHORT_ENOUGH:
                        AppendNextFragment();
                        break;
                    case AppendalValidState.TOO_LONG:
                        // Example: in "hy|phen word" the fragments are "hy", "phen" and "word"; if
                        // "phen" does not fit after "hy", withinWord is true and the line ends
                        // with "hy-".
                        if (withinWord)
                            AppendHyphenatedLineBreak();
                        else
                            AppendLineBreak();
                        break;
                    case AppendalValidState.WAY_TOO_LONG:
                        AppendNextFragment();
                        break;               //don't do line break here! first break could be in the middle of a row. This handles the case of word being longer than one row
                    default: break;
                }

                withinWord = nextBreakpointType == BreakpointType.TAG;
            }

            // The last line is added without a trailing newline.
            sb.Append(currLine.ToString());

            return sb.ToString();
        }


        private void AppendHyphenatedLineBreak()
        {
            sb.Append(currLine.ToString());
            currLine.Clear();
            // The hyphen follows the line text directly, since a line ending at a mark has no
            // trailing space.
            sb.Append("-" + System.Environment.NewLine);
        }


        private void AppendLineBreak()
        {
            sb.Append(currLine.ToString());
            currLine.Clear();
            // The line keeps the trailing space it was appended with.
            sb.Append(System.Environment.NewLine);
        }

        private void AppendNextFragment()
        {
            string fragment;
            switch (nextBreakpointType)
            {
                case BreakpointType.WS:
                    // The space goes onto the line together with the word.
                    fragment = annotatedSource.Substring(0, idx + ws.Length);
                    currLine.Append(fragment);
                    annotatedSource = annotatedSource.Substring(idx + ws.Length);

                    break;
                case BreakpointType.TAG:
                    fragment = annotatedSource.Substring(0, idx);
                    currLine.Append(fragment);
                    // The mark is skipped and never reaches the output.
                    annotatedSource = annotatedSource.Substring(idx + tag.Length);

                    break;
                case BreakpointType.NONE:
                    currLine.Append(annotatedSource);
                    annotatedSource = "";

                    break;
            }
        }

        private void IdentifyNextBreakpoint()
        {
            int firstTagIdx = annotatedSource.IndexOf(tag);
            int firstWsIdx = annotatedSource.IndexOf(ws);

            nextBreakpointType = IdentifyNextBreakpointType(firstTagIdx, firstWsIdx);
            switch (nextBreakpointType)
            {
                case BreakpointType.WS:
                    idx = firstWsIdx;
                    break;

                case BreakpointType.TAG:
                    idx = firstTagIdx;
                    break;

                default:
                    idx = -1;
                    break;
            }
        }

        private BreakpointType IdentifyNextBreakpointType(int tagIdx, int wsIdx)
        {
            if (tagIdx == -1 && wsIdx == -1)
                return BreakpointType.NONE;

            if (tagIdx == -1 && wsIdx >= 0)
                return BreakpointType.WS;

            if (tagIdx >= 0 && wsIdx == -1)
                return BreakpointType.TAG;

            // Both found: the nearer one wins; they cannot share a position because the characters
            // differ.
            if (wsIdx < tagIdx)
                return BreakpointType.WS;

            return BreakpointType.TAG;
        }

        private void Init(string annotatedText)
        {
            // idx and nextBreakpointType are not reset here because IdentifyNextBreakpoint sets
            // them before each use.
            annotatedSource = annotatedText;
            sb.Clear();
            currLine.Clear();
            withinWord = false;
        }


        private double MeasureStringWidth(string candidate)
        {
            //This gets the "current FontFamily" - not really very accurate and not too useful
            //in practice, because there could easily be variable font family within the 
            //control you are measuring
            var formattedText = new FormattedText(
                candidate,
                System.Globalization.CultureInfo.CurrentUICulture,
                System.Windows.FlowDirection.LeftToRight,
                new System.Windows.Media.Typeface(
                    textBlock.FontFamily,
                    textBlock.FontStyle,
                    textBlock.FontWeight,
                    textBlock.FontStretch),
                textBlock.FontSize,
                System.Windows.Media.Brushes.Black);

            // Same units as maxWidth, so the two can be compared directly.
            return formattedText.Width;
        }
    }
}
