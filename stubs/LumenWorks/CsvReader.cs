// Stand-in for LumenWorks.Framework.IO.Csv.CsvReader (the LumenWorks fast CSV reader, not served by
// any package registry). It holds only what SEClassFits (002_VALRETIASolidEdgeBasic) calls: the
// constructor with delimiter/quote/escape/comment characters and trimming option, HasHeaders,
// GetFieldHeaders, the [record, field] indexer and Dispose. It really reads the text: records are
// lines split at the delimiter, a field may be enclosed in the quote character (the escape character
// before a quote character keeps it), empty lines and lines starting with the comment character are
// skipped. As in the original the reader only moves forward: the indexer reads on to the record
// asked for, an earlier record or one past the end cannot be read (InvalidOperationException), a
// field outside the record raises ArgumentOutOfRangeException. Record 0 is the first record after
// the header line.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace LumenWorks.Framework.IO.Csv
{
    /// <summary>How field values are trimmed; only None is used (values are returned as read).</summary>
    [Flags]
    public enum ValueTrimmingOptions
    {
        None = 0,
    }

    public class CsvReader : IDisposable
    {
        private TextReader _reader;
        private readonly bool _hasHeaders;
        private readonly char _delimiter;
        private readonly char _quote;
        private readonly char _escape;
        private readonly char _comment;
        private string[] _headers;
        private string[] _fields;
        private long _currentRecordIndex = -1;
        private bool _initialized;
        private bool _eof;

        public CsvReader(TextReader reader, bool hasHeaders, char delimiter, char quote, char escape, char comment, ValueTrimmingOptions trimmingOptions)
        {
            if (reader == null) throw new ArgumentNullException(nameof(reader));
            _reader = reader;
            _hasHeaders = hasHeaders;
            _delimiter = delimiter;
            _quote = quote;
            _escape = escape;
            _comment = comment;
        }

        public bool HasHeaders
        {
            get { return _hasHeaders; }
        }

        /// <summary>The fields of the header line (an empty array without headers).</summary>
        public string[] GetFieldHeaders()
        {
            EnsureInitialized();
            return _headers == null ? new string[0] : (string[])_headers.Clone();
        }

        /// <summary>Field <paramref name="field"/> of record <paramref name="record"/> (0-based).</summary>
        public string this[int record, int field]
        {
            get
            {
                if (!MoveTo(record))
                    throw new InvalidOperationException("Cannot read record at index '" + record + "'.");
                if (field < 0 || field >= _fields.Length)
                    throw new ArgumentOutOfRangeException(nameof(field), field, "Field index must be included in [0, FieldCount[.");
                return _fields[field];
            }
        }

        public void Dispose()
        {
            if (_reader != null)
            {
                _reader.Dispose();
                _reader = null;
            }
        }

        private void EnsureInitialized()
        {
            if (_initialized) return;
            if (_reader == null) throw new ObjectDisposedException(GetType().FullName);
            _initialized = true;
            if (_hasHeaders)
            {
                _headers = ReadRecord();
                if (_headers == null) _eof = true;
            }
        }

        private bool MoveTo(long record)
        {
            EnsureInitialized();
            if (record < _currentRecordIndex) return false;
            while (_currentRecordIndex < record)
            {
                if (_eof) return false;
                string[] fields = ReadRecord();
                if (fields == null)
                {
                    _eof = true;
                    return false;
                }
                _fields = fields;
                _currentRecordIndex++;
            }
            return _fields != null;
        }

        /// <summary>Next record that is neither empty nor a comment; null at the end.</summary>
        private string[] ReadRecord()
        {
            if (_reader == null) throw new ObjectDisposedException(GetType().FullName);
            string line;
            while ((line = _reader.ReadLine()) != null)
            {
                if (line.Length == 0 || line[0] == _comment) continue;
                return SplitLine(line);
            }
            return null;
        }

        private string[] SplitLine(string line)
        {
            var fields = new List<string>();
            var field = new StringBuilder();
            bool quoted = false;
            for (int i = 0; i < line.Length; i++)
            {
                char c = line[i];
                if (quoted)
                {
                    if (c == _escape && i + 1 < line.Length && line[i + 1] == _quote && _escape != _quote)
                    {
                        field.Append(_quote);
                        i++;
                    }
                    else if (c == _quote)
                    {
                        if (i + 1 < line.Length && line[i + 1] == _quote)
                        {
                            field.Append(_quote);
                            i++;
                        }
                        else
                            quoted = false;
                    }
                    else
                        field.Append(c);
                }
                else if (c == _delimiter)
                {
                    fields.Add(field.ToString());
                    field.Clear();
                }
                else if (c == _quote && field.Length == 0)
                    quoted = true;
                else
                    field.Append(c);
            }
            fields.Add(field.ToString());
            return fields.ToArray();
        }
    }
}
