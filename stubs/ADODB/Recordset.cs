// Stand-in for ADODB's Recordset, RecordsetClass, Fields and Field (ActiveX Data Objects interop):
// a client-side recordset over a System.Data DataTable. Rows of a command are read at once; a table
// opened with a batch-optimistic lock (adCmdTable) is read through a SqlDataAdapter, rows added with
// AddNew and the fields' values are written back to the table by UpdateBatch.
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;

namespace ADODB
{
    public class Recordset
    {
        private DataTable _table;
        private SqlDataAdapter _adapter;
        private int _position;

        public int State => _table == null ? (int)ObjectStateEnum.adStateClosed : (int)ObjectStateEnum.adStateOpen;

        public bool EOF => Table.Rows.Count == 0 || _position >= Table.Rows.Count;

        public bool BOF => Table.Rows.Count == 0 || _position < 0;

        public Fields Fields => new Fields(this);

        internal int RecordsAffected { get; private set; } = -1;

        internal DataTable Table => _table ?? throw new InvalidOperationException("The recordset is closed.");

        internal DataRow CurrentRow => EOF || BOF ? throw new InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.") : Table.Rows[_position];

        // The first result set with columns; a command that gives none leaves the recordset closed.
        internal static Recordset FromCommand(SqlCommand command)
        {
            var recordset = new Recordset();
            using (SqlDataReader reader = command.ExecuteReader())
            {
                do
                {
                    if (reader.FieldCount == 0) continue;
                    var table = new DataTable();
                    table.Load(reader);
                    recordset._table = table;
                    break;
                } while (reader.NextResult());
                recordset.RecordsAffected = reader.RecordsAffected;
            }
            return recordset;
        }

        public void Open(object Source, object ActiveConnection, CursorTypeEnum CursorType = CursorTypeEnum.adOpenForwardOnly,
            LockTypeEnum LockType = LockTypeEnum.adLockReadOnly, int Options = -1)
        {
            // ADO also accepts a connection string here, but this stub needs a Connection, or this
            // cast throws InvalidCastException. CursorType is ignored, since all rows are read
            // into memory at once.
            var connection = (Connection)ActiveConnection;
            string source = Convert.ToString(Source);
            string commandText = Options != -1 && (Options & (int)CommandTypeEnum.adCmdTable) != 0
                ? "SELECT * FROM [" + source.Replace("]", "]]") + "]"
                : source;
            var command = new SqlCommand(commandText, connection.SqlConnection) { CommandTimeout = connection.CommandTimeout };
            var adapter = new SqlDataAdapter(command);
            var table = new DataTable();
            adapter.FillSchema(table, SchemaType.Source);
            adapter.Fill(table);
            if (LockType == LockTypeEnum.adLockBatchOptimistic)
            {
                // The insert, update and delete commands of the table's key.
                new SqlCommandBuilder(adapter);
                _adapter = adapter;
            }
            else
            {
                adapter.Dispose();
            }
            _table = table;
            _position = 0;
        }

        public void MoveNext()
        {
            if (EOF) throw new InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.");
            _position++;
        }

        public void MoveFirst()
        {
            _position = 0;
        }

        /// <summary>
        /// AddNew and Update also work on a read-only recordset, changing only the in-memory table.
        /// ADO raises an error there, because such a recordset cannot be updated.
        /// </summary>
        public void AddNew()
        {
            DataRow row = Table.NewRow();
            Table.Rows.Add(row);
            _position = Table.Rows.Count - 1;
        }

        // In batch mode the row stays pending until UpdateBatch.
        public void Update()
        {
            CurrentRow.EndEdit();
        }

        public void UpdateBatch(AffectEnum AffectRecords = AffectEnum.adAffectAll)
        {
            if (_adapter == null) throw new InvalidOperationException("The recordset cannot be updated.");
            _adapter.Update(Table);
        }

        // ADO's order: one row per column of the array's second dimension (array[field, row]).
        public object GetRows(int Rows = -1, object Start = null, object Fields = null)
        {
            // Start is ignored, so rows are always taken from the current position. ADO starts at
            // the given bookmark.
            DataColumn[] columns = Fields is object[] names
                ? names.Select(name => Table.Columns[Convert.ToString(name)] ?? throw new IndexOutOfRangeException(Convert.ToString(name))).ToArray()
                : Table.Columns.Cast<DataColumn>().ToArray();
            int count = Math.Max(0, Table.Rows.Count - _position);
            if (Rows >= 0) count = Math.Min(count, Rows);
            var result = new object[columns.Length, count];
            for (int row = 0; row < count; row++)
            {
                for (int column = 0; column < columns.Length; column++)
                {
                    result[column, row] = Field.ToVariant(Table.Rows[_position + row][columns[column]]);
                }
            }
            _position += count;
            return result;
        }

        public string GetString(StringFormatEnum StringFormat = StringFormatEnum.adClipString, int NumRows = -1,
            string ColumnDelimeter = "\t", string RowDelimeter = "\r", string NullExpr = "")
        {
            // Empty delimiters stand for ADO's defaults, a tab between columns and a CR after each row.
            if (string.IsNullOrEmpty(ColumnDelimeter)) ColumnDelimeter = "\t";
            if (string.IsNullOrEmpty(RowDelimeter)) RowDelimeter = "\r";
            var text = new StringBuilder();
            for (int rows = 0; !EOF && (NumRows < 0 || rows < NumRows); rows++, _position++)
            {
                DataRow row = Table.Rows[_position];
                text.Append(string.Join(ColumnDelimeter, row.ItemArray.Select(value => value == DBNull.Value ? NullExpr : Convert.ToString(Field.ToVariant(value)))));
                text.Append(RowDelimeter);
            }
            return text.ToString();
        }

        public void Close()
        {
            Table.Dispose();
            _adapter?.Dispose();
            _adapter = null;
            _table = null;
        }
    }

    public class RecordsetClass : Recordset
    {
    }

    public class Fields : IEnumerable
    {
        private readonly Recordset _recordset;

        internal Fields(Recordset recordset)
        {
            _recordset = recordset;
        }

        public int Count => _recordset.Table.Columns.Count;

        public Field this[object Index]
        {
            get
            {
                DataColumn column = Index is string name ? _recordset.Table.Columns[name] : _recordset.Table.Columns[Convert.ToInt32(Index)];
                if (column == null) throw new IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.");
                return new Field(_recordset, column);
            }
        }

        public IEnumerator GetEnumerator() => _recordset.Table.Columns.Cast<DataColumn>().Select(column => new Field(_recordset, column)).GetEnumerator();
    }

    public class Field
    {
        private readonly Recordset _recordset;
        private readonly DataColumn _column;

        internal Field(Recordset recordset, DataColumn column)
        {
            _recordset = recordset;
            _column = column;
        }

        public string Name => _column.ColumnName;

        public object Value
        {
            get => ToVariant(_recordset.CurrentRow[_column]);
            set => _recordset.CurrentRow[_column] = FromVariant(value);
        }

        public void AppendChunk(object Data)
        {
            // The chunk is always added to what the field already holds. In ADO, the first
            // AppendChunk after the field is set overwrites the data, and only later calls append.
            object current = _recordset.CurrentRow[_column];
            if (Data is byte[] bytes && current is byte[] existing)
            {
                var joined = new byte[existing.Length + bytes.Length];
                existing.CopyTo(joined, 0);
                bytes.CopyTo(joined, existing.Length);
                Data = joined;
            }
            else if (Data is string text && current is string existingText)
            {
                Data = existingText + text;
            }
            Value = Data;
        }

        // ADO hands a uniqueidentifier over as its braced string.
        internal static object ToVariant(object value) => value is Guid guid ? guid.ToString("B").ToUpperInvariant() : value;

        private object FromVariant(object value)
        {
            if (value == null) return DBNull.Value;
            Type type = _column.DataType;
            if (value == DBNull.Value || type.IsInstanceOfType(value)) return value;
            if (type == typeof(Guid)) return new Guid(Convert.ToString(value));
            return Convert.ChangeType(value, type);
        }
    }
}
