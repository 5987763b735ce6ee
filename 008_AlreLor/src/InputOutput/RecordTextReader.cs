using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;

namespace AlreLor.InputOutput
{
	/// <summary>
	/// Wraps another TextReader and returns whole records from ReadLine; the character-level Read,
	/// Peek and ReadBlock methods pass straight through to the source without record handling.
	/// </summary>
	[Serializable]
	[ComVisible(true)]
    public class RecordTextReader : TextReader
    {
        private TextReader source;
        public RecordTextReaderOptions Options
        {
            get
            {
                return this._Options;
            }
            set
            {
                this._Options = value;
            }
        }
        public long CurrentRecordNumber
        {
            get;
            private set;
        } = 0;
        public long CurrentLineNumber
        {
            get;
            private set;
        } = 0;
        private RecordTextReaderOptions _Options = null;
        private bool disposeSource = false;
        private Queue<string> queue = new Queue<string>();

        /// <summary>
        /// Stream constructors wrap the stream in a UTF-8 StreamReader that detects a byte order
        /// mark, and this reader then owns and disposes it.
        /// </summary>
        public RecordTextReader(Stream stream)
        {
            if (stream == null) throw new ArgumentNullException("stream");
            if (!stream.CanRead) throw new ArgumentException("The stream is not readable.");
            this.source = new StreamReader(stream, Encoding.UTF8, true);
            this.disposeSource = true;
        }

        public RecordTextReader(Stream stream, RecordTextReaderOptions options)
        {
            if (stream == null) throw new ArgumentNullException("stream");
            if (!stream.CanRead) throw new ArgumentException("The stream is not readable.");
            this.source = new StreamReader(stream, Encoding.UTF8, true);
            this.disposeSource = true;
            this.Options = options;
        }

        /// <summary>
        /// A TextReader passed in is not marked as owned, but Dispose below still disposes it.
        /// </summary>
        public RecordTextReader(TextReader reader)
        {
            if (reader == null) throw new ArgumentNullException("reader");
            this.source = reader;
        }
        public RecordTextReader(TextReader reader,RecordTextReaderOptions options)
        {
            if (reader == null) throw new ArgumentNullException("reader");
            this.source = reader;
            this.Options = options;
        }

        /// <summary>
        /// The finalizer disposes an owned source only when Dispose was not called first, because
        /// Dispose sets source to null.
        /// </summary>
        ~RecordTextReader()
        {
            Dispose(false);
            if(this.disposeSource) if(this.source!=null) this.source.Dispose();
        }

        public override int Peek()
        {
            return this.source.Peek();
        }

        public override int Read()
        {
            return this.source.Read();
        }

        public override int Read([In, Out] char[] buffer, int index, int count)
        {
            return this.source.Read(buffer, index, count);
        }

        public override int ReadBlock([In, Out] char[] buffer, int index, int count)
        {
            return this.source.ReadBlock(buffer, index, count);
        }
        Regex _transformRegex;

        /// <summary>
        /// The compiled transform regex is built once and cached; changing the pattern in Options
        /// afterwards has no effect on an already built instance.
        /// </summary>
        Regex TransformRegex
        {
            get
            {
                if (this.Options == null) return null;
                if (this.Options.TransformationRegExConfiguration == null) return null;
                if (string.IsNullOrWhiteSpace(this.Options.TransformationRegExConfiguration.RegExPattern)) return null;
                if (_transformRegex == null)
                    _transformRegex = this.Options.TransformationRegExConfiguration.MakeRegex(true);
                return _transformRegex;

            }

        }

        /// <summary>
        /// Returns the next record, or null at end of input; in block mode null can also mean that
        /// a record was filtered out while more input remains.
        /// </summary>
        public override string ReadLine()
        {
            string tmpRecord;

            if (this.source == null) throw new ObjectDisposedException("RecordTextReader", "Cannot read from a closed stream.");

            // Pieces of a block record are joined with the configured separator characters,
            // falling back to Environment.NewLine.
            char[] newLineChars = Options?.LineSeparatorChars ?? Environment.NewLine.ToCharArray();

            if (this.Options == null ||
                this.Options.RecordType == RecordTextReaderOptions.RecordTextReaderTypeEnum.SingleLineRecord)
            {
                // An AdvancedTextReader source reports its own line number, so skipped and comment
                // lines are counted; other sources only advance by one per call.
                if(this.source is AdvancedTextReader) this.CurrentLineNumber = ((AdvancedTextReader)this.source).CurrentLineNumber; else this.CurrentLineNumber++;
                this.CurrentRecordNumber++;
                // The record number grows even at end of input, when ReadLine returns null.
                return this.source.ReadLine(); //note that we always increase the record number if we reach here, even if the line that we are returning may have been empty (why? b/c it would have been skipped by the code downstream if we get here it wasn't skipped based on the AdvancedTextReaderOptions, so it is being returned....so we should be accurate with our record numbers
            }
            else if (this.Options.RecordType == RecordTextReaderOptions.RecordTextReaderTypeEnum.EntireFileIsOneRecord)
            {
                // The whole remaining input is one record, so later calls return null.
                string entireFile = this.source.ReadToEnd();
                if (entireFile.Length == 0 && this.CurrentRecordNumber > 0) return null;
                this.CurrentLineNumber = 1; //always return the currentLineNumber of 1, in this case since this mode is the entire file is only one line.
                this.CurrentRecordNumber = 1;
                return entireFile;
            }
            else
            {
                StringBuilder tmpStrBuilder = new StringBuilder();
                string line = null;
                // IsInsideRecord true means no header has been seen yet for this record; it turns
                // false once the header opens the record.
                bool IsInsideRecord = true;
                bool NeedsOutput = true;

                //checking against "None" really means "Don't Know"  In this case the code will leave the collection flag alone and not use the filter at all
                if(this?.Options.RecordHeader != null && this?.Options.RecordHeader?.MatchingType!=StringMatchingConfiguration.MatchingCondition.None) NeedsOutput=false;

                while (true)
                {
                    // read the next line (unlcuding the cached ones...), stop if EOF
                    if (queue.Count > 0)
                        line = queue.Dequeue();
                    else
                    {
                        // Lines are taken from the queue first, so a header that closed the
                        // previous record is seen again as the start of this one.
                        line = this.source.ReadLine();
                    }

                    if (line == null)
                    {
                        // EOF
                        break;
                    }

                    // Apply the rule: if the new line is a record header

                    if (this?.Options.RecordHeader?.MatchingType != StringMatchingConfiguration.MatchingCondition.None &&
                       (this?.Options.RecordHeader?.IsMatch(line) == true))
                    {
                        // Only the first header opens a record; a second header closes the current
                        // one.
                        if (IsInsideRecord == true)
                        {
                            //Start of a record: keep the header line if requested and collect the lines that follow
                            if(this.source is AdvancedTextReader) this.CurrentLineNumber = ((AdvancedTextReader)this.source).CurrentLineNumber; else this.CurrentLineNumber++; //if could have been set before but there is no harm...its either the same or an ++
                            if (this.Options.IncludeRecordHeaderLine)
                            {
                                if (tmpStrBuilder.Length > 0) tmpStrBuilder.Append(newLineChars);
                                tmpStrBuilder.Append(line);
                            }
                            NeedsOutput = true;
                            IsInsideRecord = false;
                        }
                        else
                        {
                            //The next record has been reached.....
                            queue.Enqueue(line);  //So the NEXT record's header can be prepared
                            tmpRecord = tmpStrBuilder.ToString(); //Here's the record we've been working on
                            if (this.TransformRegex != null) tmpRecord = this.TransformRegex.Replace(tmpRecord, this.Options.TrasformationReplacementString);
                            // A filtered record is discarded and collection restarts, but the
                            // queued header is read again and opens the next record.
                            if (FilterThisLine(ref tmpRecord))
                            {
                                if (this?.Options.RecordHeader?.MatchingType != StringMatchingConfiguration.MatchingCondition.None) NeedsOutput = false;
                                tmpStrBuilder.Clear();
                                IsInsideRecord = true;
                                continue;
                            }

                            if (FilterThisLine(ref tmpRecord))
                            {
                                if (this?.Options.RecordHeader?.MatchingType != StringMatchingConfiguration.MatchingCondition.None) NeedsOutput = false;
                                // Returning null here does not mean end of input; the queued
                                // header is still pending.
                                return null; //This would return an empty record, so search for the next
                            }

                            // Output the record
                            CurrentRecordNumber++;
                            return tmpRecord;
                        }
                    }
                    // Apply the rule: if the new line is a record footer
                    else
                    if (this?.Options.RecordFooter?.MatchingType != StringMatchingConfiguration.MatchingCondition.None &&
                            (this?.Options.RecordFooter.IsMatch(line) == true))
                    {
                        // A footer closes the record right away, whether or not a header opened
                        // it.
                        if (this.Options.IncludeRecordFooterLine)
                        {
                            if (tmpStrBuilder.Length > 0) tmpStrBuilder.Append(newLineChars);
                            tmpStrBuilder.Append(line);
                        }

                      
                        if(this.source is AdvancedTextReader) this.CurrentLineNumber = ((AdvancedTextReader)this.source).CurrentLineNumber; else this.CurrentLineNumber++;
                        // Output the record
                        tmpRecord = tmpStrBuilder.ToString(); //Here's the record we've been working on
                        if (this.TransformRegex != null) tmpRecord = this.TransformRegex.Replace(tmpRecord, this.Options.TrasformationReplacementString);
                        if (FilterThisLine(ref tmpRecord))
                        {
                            if (this?.Options.RecordHeader != null && this?.Options.RecordHeader?.MatchingType != StringMatchingConfiguration.MatchingCondition.None) NeedsOutput = false;
                            // After a filtered footer record the builder is cleared, so its
                            // text does not carry into the next record.
                            tmpStrBuilder.Clear();
                            continue;
                        }
                        CurrentRecordNumber++;
                        return tmpRecord;
                    }
                    else
                    {
                        //If is not a header or a footer, then append to the end of the existing record
                        if (NeedsOutput == true)
                        {
                            if (tmpStrBuilder.Length > 0) tmpStrBuilder.Append(newLineChars);
                            tmpStrBuilder.Append(line);
                        }
                    }
                }

                // With a footer configured, text left after the last footer at end of input is
                // dropped.
                if (this?.Options.RecordFooter?.MatchingType!=StringMatchingConfiguration.MatchingCondition.None)
                    return null;

                if (tmpStrBuilder.Length == 0 && line == null)
                    return null; //This would return an empty record, so search for the next
                tmpRecord = tmpStrBuilder.ToString(); //Here's the record we've been working on
                if (this.TransformRegex != null) tmpRecord = this.TransformRegex.Replace(tmpRecord, this.Options.TrasformationReplacementString);
                if (FilterThisLine(ref tmpRecord))
                {
                    if (this?.Options.RecordHeader?.MatchingType != StringMatchingConfiguration.MatchingCondition.None) NeedsOutput = false;
                    return null; //This would return an empty record, so search for the next
                }
                CurrentRecordNumber++;
                return tmpRecord;
            }
        }

        /// <summary>
        /// Returns true when any filter matches, meaning the record is dropped; null Options or an
        /// empty filter list keep everything.
        /// </summary>
        private bool FilterThisLine(ref string line)
        {
            if (this.Options == null)
                return false;

           
            if (this.Options.Filters!=null && this.Options.Filters.Count>0)
            {
                foreach (var filter in this.Options.Filters)
                {
                    if (filter.IsMatch(line))
                    {
                        return true;
                    }
                }
            }
            
            return false;
        }

        public override string ReadToEnd()
        {

             return this.source.ReadToEnd();
        }

        // ASYNC methods

        //Task both reads the string and does the filtering on the record, so we have to make sure it happens in the correct order with a lock
        public Task<int> ReadAsync()
        {
            lock (this.queue)
            {
                return Task.Run(() => this.Read());
            }
        }

        [ComVisible(false)]
        public override Task<int> ReadAsync([In, Out] char[] buffer, int index, int count)
        {
            lock (this.queue)
            {
                return Task.Run(() => this.Read(buffer, index, count));
            }

        }

        [ComVisible(false)]
        public override Task<string> ReadLineAsync()
        {
            lock (this.queue)
            {
                return Task.Run(() => this.ReadLine());
            }

        }

        [ComVisible(false)]
        public override Task<int> ReadBlockAsync([In, Out] char[] buffer, int index, int count)
        {
            lock (this.queue)
            {
                return Task.Run(() => this.ReadBlock(buffer, index, count));
            }
        }

        [ComVisible(false)]
        public override Task<string> ReadToEndAsync()
        {
            lock (this.queue)
            {
                return Task.Run(() => this.ReadToEnd());
            }

        }


        /// <summary>
        /// The queue is set to null, so any further block-mode ReadLine call throws instead of
        /// reading.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            this.queue = null;
            if (disposing && this.source != null)
            {
                this.source.Dispose();
                this.source = null;
            }
        }
    }
}
