/*
 * Turns a stream into a sequence of cleaned-up lines, with a layered pull: ReadLine asks Prefetch
 * for one line of lookahead, Prefetch takes physical lines from ReadRawLine and runs them through
 * Process until one survives, and ReadRawLine reads from ReadSourceLine while applying the
 * skip-first and hold-back-last counts. The character methods Read, Peek and ReadToEnd sit on top
 * through FillChars, which buffers one returned line at a time in _chars. Process keeps state
 * between lines in _inComment, so multi-line comments may span lines. The StreamReader is only
 * created on the first read, which lets Options be assigned after construction.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace AlreLor.InputOutput
{
    /// <summary>
    /// Reads lines from a stream applying AdvancedTextReaderOptions: custom line separator, first and
    /// last lines skipped, start-of-line, end-of-line and multi-line comments removed, empty lines
    /// and lines matching a filter dropped. Read, Peek and ReadToEnd return the text of the
    /// resulting lines joined by Environment.NewLine.
    /// </summary>
    public class AdvancedTextReader : TextReader
    {
        /// <summary>
        /// Owned by this reader: Dispose closes it together with the StreamReader.
        /// </summary>
        private Stream _stream;
        private StreamReader _reader;
        /// <summary>
        /// Physical line number and text of lines read ahead; it holds up to IgnoreLastLines + 1
        /// entries so the trailing lines can be withheld until the end of the source is known.
        /// </summary>
        private readonly Queue<KeyValuePair<long, string>> _ahead = new Queue<KeyValuePair<long, string>>();
        /// <summary>
        /// Counts every physical line read, skipped ones included, so the numbers put in _ahead are
        /// true source line numbers.
        /// </summary>
        private long _rawLineNumber;
        private bool _rawEof;
        /// <summary>
        /// True while a multi-line comment opened on an earlier line is still unclosed; only set
        /// when both start and end markers are configured.
        /// </summary>
        private bool _inComment;
        /// <summary>
        /// One-line lookahead filled by Prefetch; when _hasNext is false, _next and _nextLineNumber
        /// are stale.
        /// </summary>
        private bool _hasNext;
        private string _next;
        private long _nextLineNumber;
        /// <summary>
        /// Text of the returned line currently being handed out by Read/Peek, with _charPos
        /// indexing the next character to give.
        /// </summary>
        private string _chars = "";
        private int _charPos;

        public AdvancedTextReader(Stream stream) : this(stream, null) { }

        public AdvancedTextReader(Stream stream, AdvancedTextReaderOptions options)
        {
            _stream = stream ?? throw new ArgumentNullException(nameof(stream));
            Options = options;
        }

        /// <summary>Set before the first read; CodePage is taken when reading starts.</summary>
        public AdvancedTextReaderOptions Options { get; set; }

        /// <summary>Physical line (or separator-delimited segment) number of the last line returned.</summary>
        public long CurrentLineNumber { get; private set; }

        /// <summary>True when no further line will be returned.</summary>
        public bool EndOfStream => _charPos >= _chars.Length && !Prefetch();

        public override string ReadLine()
        {
            // Prefetch leaves the line in _next; clearing _hasNext consumes it so the following
            // call fetches a new one.
            if (!Prefetch()) return null;
            _hasNext = false;
            CurrentLineNumber = _nextLineNumber;
            return _next;
        }

        public override int Peek()
        {
            // Does not advance _charPos, so the next Read returns the same character.
            return FillChars() ? _chars[_charPos] : -1;
        }

        public override int Read()
        {
            return FillChars() ? _chars[_charPos++] : -1;
        }

        public override string ReadToEnd()
        {
            var sb = new StringBuilder();
            while (FillChars())
            {
                sb.Append(_chars, _charPos, _chars.Length - _charPos);
                _charPos = _chars.Length;
            }
            return sb.ToString();
        }

        /// <summary>
        /// A newline is appended only when Prefetch finds another line, so the character output
        /// never ends with a newline. An empty last line gives an empty _chars and the recursive
        /// call then returns false; an empty line with others after it becomes just
        /// Environment.NewLine and counts as text.
        /// </summary>
        private bool FillChars()
        {
            if (_charPos < _chars.Length) return true;
            string line = ReadLine();
            if (line == null) return false;
            _chars = Prefetch() ? line + Environment.NewLine : line;
            _charPos = 0;
            return _chars.Length > 0 || FillChars();
        }

        /// <summary>Finds the next line to return, if any, without consuming it.</summary>
        private bool Prefetch()
        {
            // Loops past lines that Process drops; at the end _hasNext stays false and later calls
            // return false quickly because ReadRawLine sees _rawEof.
            while (!_hasNext)
            {
                string raw = ReadRawLine(out long number);
                if (raw == null) return false;
                string line = Process(raw);
                if (line == null) continue;
                _next = line;
                _nextLineNumber = number;
                _hasNext = true;
            }
            return true;
        }

        /// <summary>Next physical line after SkipFirstLines, holding back the last IgnoreLastLines lines.</summary>
        private string ReadRawLine(out long number)
        {
            uint ignoreLast = Options?.IgnoreLastLines ?? 0;
            while (!_rawEof && _ahead.Count <= ignoreLast)
            {
                string line = ReadSourceLine();
                if (line == null) { _rawEof = true; break; }
                _rawLineNumber++;
                // Example: with SkipFirstLines 3 the first queued line is numbered 4, keeping
                // CurrentLineNumber a physical line number.
                if (_rawLineNumber > (Options?.SkipFirstLines ?? 0))
                    _ahead.Enqueue(new KeyValuePair<long, string>(_rawLineNumber, line));
            }
            number = 0;
            // At the end only withheld lines remain, so null is returned with number 0.
            if (_ahead.Count <= ignoreLast) return null;
            var item = _ahead.Dequeue();
            number = item.Key;
            return item.Value;
        }

        private string ReadSourceLine()
        {
            if (_reader == null)
                _reader = new StreamReader(_stream, Encoding.GetEncoding(Options?.CodePage ?? Encoding.UTF8.CodePage), true);
            char[] sep = Options?.LineSeparatorChars;
            // Without a custom separator StreamReader.ReadLine splits on \n, \r or \r\n.
            if (sep == null || sep.Length == 0) return _reader.ReadLine();
            var sb = new StringBuilder();
            int c;
            // Reads one character at a time until the buffer ends with the separator, which is cut
            // off; with separator "||", "a||b" gives "a" then "b", and a source ending in the
            // separator yields no empty last segment.
            while ((c = _reader.Read()) >= 0)
            {
                sb.Append((char)c);
                if (sb.Length >= sep.Length && EndsWith(sb, sep))
                    return sb.ToString(0, sb.Length - sep.Length);
            }
            return sb.Length > 0 ? sb.ToString() : null;
        }

        /// <summary>
        /// Compares the last sep.Length characters from the end; the caller checks that sb is at
        /// least that long.
        /// </summary>
        private static bool EndsWith(StringBuilder sb, char[] sep)
        {
            for (int i = 1; i <= sep.Length; i++)
                if (sb[sb.Length - i] != sep[sep.Length - i]) return false;
            return true;
        }

        /// <summary>Applies comments, empty-line and filter rules; null means the line is dropped.</summary>
        private string Process(string line)
        {
            var o = Options;
            // With no Options every line is returned unchanged.
            if (o == null) return line;
            StringComparison cmp = o.StringComparisonType;
            string mlStart = o.MultilineCommentStartChars == null ? null : new string(o.MultilineCommentStartChars);
            string mlEnd = o.MultilineCommentEndChars == null ? null : new string(o.MultilineCommentEndChars);
            string eol = o.EndOfLineCommentChars == null ? null : new string(o.EndOfLineCommentChars);
            bool removed = false;

            // Continuation of an open comment: text up to and including the end marker is removed,
            // and a line without the end marker is dropped entirely.
            if (_inComment)
            {
                int end = line.IndexOf(mlEnd, cmp);
                if (end < 0) return null;
                line = line.Substring(end + mlEnd.Length);
                _inComment = false;
                removed = true;
            }

            // Checked after any leftover multi-line comment is removed, so text following an end
            // marker can itself be a start-of-line comment.
            if (!string.IsNullOrEmpty(o.StartOfLineComment) &&
                (o.StartOfLineCommentCanStartWithSpaces ? line.TrimStart() : line).StartsWith(o.StartOfLineComment, cmp))
                return null;

            var sb = new StringBuilder();
            while (line.Length > 0)
            {
                int start = mlStart == null || mlEnd == null ? -1 : line.IndexOf(mlStart, cmp);
                int eolPos = eol == null ? -1 : line.IndexOf(eol, cmp);
                if (eolPos >= 0 && (start < 0 || eolPos < start))
                {
                    sb.Append(line, 0, eolPos);
                    removed = true;
                    break;
                }
                if (start < 0) { sb.Append(line); break; }
                sb.Append(line, 0, start);
                removed = true;
                int end = line.IndexOf(mlEnd, start + mlStart.Length, cmp);
                // Unclosed comment: the rest of the line is dropped and the following lines are
                // treated as comment until an end marker appears.
                if (end < 0) { _inComment = true; break; }
                line = line.Substring(end + mlEnd.Length);
            }
            line = sb.ToString();

            // A line left blank by comment removal is always dropped; a line that was already
            // blank or whitespace-only is dropped only when IgnoreEmptyLines is set.
            if ((removed || o.IgnoreEmptyLines) && string.IsNullOrWhiteSpace(line)) return null;
            // Filters see the text after comment removal, and the first match drops the line.
            foreach (var filter in o.Filters)
                if (filter.IsMatch(line)) return null;
            return line;
        }

        /// <summary>
        /// Disposes the StreamReader and the stream, then nulls them so a second Dispose does
        /// nothing more.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            if (disposing)
            {
                _reader?.Dispose();
                _stream?.Dispose();
                _reader = null;
                _stream = null;
            }
        }
    }
}
