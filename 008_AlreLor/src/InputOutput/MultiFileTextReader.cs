using System;
using System.IO;
using System.Linq;

namespace AlreLor.InputOutput
{
    /// <summary>
    /// Reads several files as one continuous text, opening each file only when the previous one is
    /// exhausted.
    /// </summary>
    public class MultiFileTextReader : TextReader
    {
        private readonly string[] _streamURIs;

        public string[] URIs { get { return this._streamURIs;} }


        public AdvancedTextReader CurrentReader {  get { return this._currentReader; } }
        public long TotalLines { get { return this._TotalLines; } }
        public long TotalChars { get { return this._TotalChars; } }

        /// <summary>
        /// Returns the file behind the current reader; the index has already moved past it, hence
        /// minus one, and this throws before any file is loaded.
        /// </summary>
        public string GetCurrenStreamName()
        {
            return this._streamURIs[this._currentStreamIndex - 1];
        }
        private int _currentStreamIndex = 0;
        private AdvancedTextReader _currentReader = null;
        private long _TotalLines = 0;
        private long _TotalChars = 0;

        private AdvancedTextReaderOptions Options { get; set; } = null;

        public MultiFileTextReader(string[] streamURIs, AdvancedTextReaderOptions options = null)
        {
            if (streamURIs == null) throw new ArgumentNullException("streamURIs");
            this.Options = options;
            this._streamURIs = streamURIs;
            if(this._streamURIs.Length>0)
                this._currentReader = LoadNextStream();
        }

        private AdvancedTextReader LoadNextStream()
        {
            //we set the reader to null because it will trigger a check in the parent function that if the reader is null, call loadnextstream to get the next one, 
            //aka, a loop until something is returned and it gets cleaned up. leaving it non-null will mean trouble trying to read from the a null reader at the end of the file list
            if (this._currentStreamIndex >= this._streamURIs.Length) return null; 
            // The index is advanced before the open, so a file that fails to open is skipped on
            // the next call.
            Stream inStream = StreamFactory.GetStream(this._streamURIs[this._currentStreamIndex++]);
            return new AdvancedTextReader(inStream, this.Options);
        }

        public override int Read()
        {
            // no current reader set or we reached the end of the current?
            while (this._currentReader == null ||
                this._currentReader.EndOfStream)
            {
                //clean up
                if (this._currentReader != null && this._currentReader.EndOfStream)
                    this._currentReader.Dispose();
                //load the next reader, or null if there are no more
                this._currentReader = LoadNextStream();
                if (this._currentReader == null)
                    return -1;
            }

            // read the current character
            int retVal = this._currentReader.Read();
            // Counts one per call, including the end-of-file -1 result.
            this._TotalChars++;

            // return it
            return retVal;
        }

        public override string ReadLine()
        {
            // Code put changed in case a file has a single line only (and nothing else in it) - there's no reason to prevent it from returning the line
            // if there is no new line at the end of the file.
            // If the current reader is null or we reached the end, 
            while (this._currentReader == null ||
                this._currentReader.EndOfStream)
            {
                // dispose the previous reader
                if (this._currentReader != null && this._currentReader.EndOfStream)
                    this._currentReader.Dispose();

                // load the next reader
                this._currentReader = LoadNextStream();
                if (this._currentReader == null)
                    return null;
            }

            // read the next line from the current reader
            string retVal = this._currentReader.ReadLine();

            // return it
            this._TotalLines++;
            // Line terminators are not counted in TotalChars.
            this._TotalChars += retVal.Length;
            return retVal;

        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            if (this._currentReader != null) this._currentReader.Dispose();
        }
    }

}
