// Stands in for the EVTX reader library (namespace evtx: EventLog, EventRecord) used by
// 007's EvtxECmdEventLogParser. It walks the file, chunk and record headers of a .evtx file and
// yields each record's number and time; the binary XML payload is not decoded.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace evtx
{
    public class EventLog
    {
        private readonly byte[] _data;
        private readonly string _sourceFile;

        public EventLog(Stream stream)
        {
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            _data = ms.ToArray();
            _sourceFile = (stream as FileStream)?.Name;
            if (_data.Length < 8 || Encoding.ASCII.GetString(_data, 0, 7) != "ElfFile")
                throw new InvalidDataException("Not an EVTX file: the ElfFile signature is missing.");
        }

        /// <summary>Event maps only name fields of decoded payloads, which this reader does not decode.</summary>
        public static void LoadMaps(string mapsDirectory) { }

        public IEnumerable<EventRecord> GetEventRecords()
        {
            for (int chunk = 4096; chunk + 512 <= _data.Length; chunk += 65536)
            {
                if (Encoding.ASCII.GetString(_data, chunk, 7) != "ElfChnk") continue;
                int end = chunk + (int)BitConverter.ToUInt32(_data, chunk + 48);
                for (int pos = chunk + 512; pos + 24 <= Math.Min(end, _data.Length);)
                {
                    if (BitConverter.ToUInt32(_data, pos) != 0x00002a2a) break;
                    int size = (int)BitConverter.ToUInt32(_data, pos + 4);
                    if (size < 28) break;
                    ulong id = BitConverter.ToUInt64(_data, pos + 8);
                    yield return new EventRecord
                    {
                        RecordNumber = (long)id,
                        EventRecordId = id.ToString(),
                        TimeCreated = new DateTimeOffset(DateTime.FromFileTimeUtc(BitConverter.ToInt64(_data, pos + 16))),
                        SourceFile = _sourceFile
                    };
                    pos += size;
                }
            }
        }
    }

    public class EventRecord
    {
        public long RecordNumber { get; set; }
        public string EventRecordId { get; set; }
        public DateTimeOffset TimeCreated { get; set; }
        /// <summary>
        /// EventId and the fields after it stay 0, null or false on every record, except
        /// SourceFile. The EvtxECmd reader fills them from the decoded event.
        /// </summary>
        public int EventId { get; set; }
        public string Level { get; set; }
        public string Provider { get; set; }
        public string Channel { get; set; }
        public int ProcessId { get; set; }
        public int ThreadId { get; set; }
        public string Computer { get; set; }
        public string UserId { get; set; }
        public string MapDescription { get; set; }
        public string UserName { get; set; }
        public string RemoteHost { get; set; }
        public string PayloadData1 { get; set; }
        public string PayloadData2 { get; set; }
        public string PayloadData3 { get; set; }
        public string PayloadData4 { get; set; }
        public string PayloadData5 { get; set; }
        public string PayloadData6 { get; set; }
        public string ExecutableInfo { get; set; }
        public bool HiddenRecord { get; set; }
        public string SourceFile { get; set; }
        public string Keywords { get; set; }
        public string Payload { get; set; }
    }
}
