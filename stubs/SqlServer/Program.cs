// Stand-in for SQL Server, for machines where none can be had. It listens on 127.0.0.1 at the
// port given on the command line and speaks just enough TDS 7.4 (MS-TDS) for the document data
// access part: PRELOGIN without encryption, LOGIN7 (any login), begin/commit/rollback transaction
// requests, and RPC calls of the five document procedures of DocumentDataBase.sql, answered from
// an in-memory documents table. A rollback undoes what its transaction changed.
using System;
using System.Collections;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SqlServerStandIn
{
	class Program
	{
		static void Main(string[] args)
		{
			int port = args.Length > 0 ? int.Parse(args[0]) : 1433;
			TcpListener listener = new TcpListener(IPAddress.Loopback, port);
			listener.Start();
			Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:{0}", port);
			Documents documents = new Documents();
			while (true)
			{
				TcpClient client = listener.AcceptTcpClient();
				Connection connection = new Connection(client, documents);
				Thread thread = new Thread(new ThreadStart(connection.Run));
				thread.IsBackground = true;
				thread.Start();
			}
		}
	}

	/// <summary>
	/// The documents table and its five procedures. Every change is logged in the transaction that
	/// made it, so that a rollback can undo it.
	/// </summary>
	class Documents
	{
		public static readonly string[] Columns = { "id", "title", "content", "author_user_id", "reviewer_user_id", "state_id", "state_name" };
		private ArrayList _rows = new ArrayList();
		private int _nextId = 1;

		/// <summary>
		/// Changes made in an open transaction go straight into the shared rows, so other
		/// connections read them before commit and nothing is locked. SQL Server differs: under the
		/// default read-committed level, other sessions do not read uncommitted rows.
		/// </summary>
		public ArrayList Call(string procedure, Hashtable p, ArrayList undoLog, out int count)
		{
			lock (this)
			{
				ArrayList result = new ArrayList();
				count = -1;
				switch (procedure.ToLower())
				{
					case "quabetro_da_sp_insert_document":
					{
						object[] row = new object[] { _nextId++, Get(p, "@title"), Get(p, "@content"), Get(p, "@author_user_id"),
							Get(p, "@reviewer_user_id"), Get(p, "@state_id"), Get(p, "@state_name") };
						_rows.Add(row);
						Log(undoLog, row, null);
						result.Add(row.Clone());
						break;
					}
					case "quabetro_da_sp_update_document":
					{
						object[] row = Find(Get(p, "@id"));
						if (row != null)
						{
							Log(undoLog, row, row.Clone());
							for (int i = 1; i < Columns.Length; i++)
							{
								object value = Get(p, "@" + Columns[i]);
								if (value != null)
									row[i] = value;
							}
							result.Add(row.Clone());
						}
						break;
					}
					case "quabetro_da_sp_read_document":
					{
						object[] row = Find(Get(p, "@id"));
						if (row != null)
							result.Add(row.Clone());
						break;
					}
					case "quabetro_da_sp_get_documents":
					{
						string title = Get(p, "@title") as string;
						foreach (object[] row in _rows)
						{
							if (!string.IsNullOrEmpty(title) && (row[1] == null || ((string)row[1]).ToLower().IndexOf(title.ToLower()) < 0))
								continue;
							if (Matches(row[3], Get(p, "@author_user_id")) && Matches(row[4], Get(p, "@reviewer_user_id")) && Matches(row[5], Get(p, "@state_id")))
								result.Add(row.Clone());
						}
						break;
					}
					case "quabetro_da_sp_delete_document":
					{
						object[] row = Find(Get(p, "@id"));
						count = 0;
						if (row != null)
						{
							_rows.Remove(row);
							Log(undoLog, row, row.Clone());
							count = 1;
						}
						return null;
					}
					default:
						throw new TdsError(2812, string.Format("Could not find stored procedure '{0}'.", procedure));
				}
				return result;
			}
		}

		/// <summary>
		/// Undoes a transaction's changes, newest first.
		/// </summary>
		public void Undo(ArrayList undoLog)
		{
			lock (this)
			{
				for (int i = undoLog.Count - 1; i >= 0; i--)
				{
					object[] entry = (object[])undoLog[i];
					object[] row = (object[])entry[0];
					object[] before = (object[])entry[1];
					if (before == null)
						_rows.Remove(row);
					else
					{
						before.CopyTo(row, 0);
						if (!_rows.Contains(row))
							_rows.Add(row);
					}
				}
				_rows.Sort(new IdComparer());
				undoLog.Clear();
			}
		}

		private static void Log(ArrayList undoLog, object[] row, object before)
		{
			if (undoLog != null)
				undoLog.Add(new object[] { row, before });
		}

		private static object Get(Hashtable p, string name)
		{
			if (!p.ContainsKey(name))
				throw new TdsError(201, string.Format("Procedure or function expects parameter '{0}', which was not supplied.", name));
			return p[name];
		}

		private object[] Find(object id)
		{
			foreach (object[] row in _rows)
			{
				if (row[0].Equals(id))
					return row;
			}
			return null;
		}

		private static bool Matches(object stored, object filter)
		{
			string text = filter as string;
			return string.IsNullOrEmpty(text) || string.Compare(stored as string, text, true) == 0;
		}

		class IdComparer : IComparer
		{
			public int Compare(object x, object y)
			{
				return ((int)((object[])x)[0]).CompareTo((int)((object[])y)[0]);
			}
		}
	}

	class TdsError : Exception
	{
		public readonly int Number;
		public TdsError(int number, string message) : base(message)
		{
			Number = number;
		}
	}

	/// <summary>
	/// One client connection: reads TDS messages and writes the answers.
	/// </summary>
	class Connection
	{
		const int PacketSize = 4096;
		private TcpClient _client;
		private Stream _stream;
		private Documents _documents;
		private ArrayList _undoLog;
		private long _transactionId;
		private static long _lastTransactionId;

		public Connection(TcpClient client, Documents documents)
		{
			_client = client;
			_stream = client.GetStream();
			_documents = documents;
		}

		public void Run()
		{
			try
			{
				byte type;
				byte[] message;
				while ((message = ReadMessage(out type)) != null)
				{
					MemoryStream response = new MemoryStream();
					BinaryWriter w = new BinaryWriter(response, Encoding.Unicode);
					switch (type)
					{
						case 0x12: PreLogin(w); break;
						case 0x10: Login(w); break;
						case 0x0E: TransactionRequest(new BinaryReader(new MemoryStream(message), Encoding.Unicode), w); break;
						case 0x03: Rpc(new BinaryReader(new MemoryStream(message), Encoding.Unicode), w); break;
						// Any other message type, such as a SQL batch or an attention signal, gets
						// an error here, unlike SQL Server, which runs batches and acknowledges
						// attention.
						default:
							WriteError(w, new TdsError(40000, "Only stored procedure calls are supported."));
							WriteDone(w, 0xFD, 0x0002, 0, 0);
							break;
					}
					WriteMessage(response.ToArray());
				}
			}
			catch (IOException)
			{
			}
			finally
			{
				if (_undoLog != null)
					_documents.Undo(_undoLog);
				_client.Close();
			}
		}

		private byte[] ReadMessage(out byte type)
		{
			MemoryStream message = new MemoryStream();
			byte[] header = new byte[8];
			type = 0;
			while (true)
			{
				if (!ReadFully(header, 8))
					return null;
				type = header[0];
				int length = (header[2] << 8) | header[3];
				byte[] data = new byte[length - 8];
				if (!ReadFully(data, data.Length))
					return null;
				message.Write(data, 0, data.Length);
				if ((header[1] & 0x01) != 0)
					return message.ToArray();
			}
		}

		private bool ReadFully(byte[] buffer, int count)
		{
			int read = 0;
			while (read < count)
			{
				int n = _stream.Read(buffer, read, count - read);
				if (n <= 0)
					return false;
				read += n;
			}
			return true;
		}

		private void WriteMessage(byte[] data)
		{
			int offset = 0;
			byte packetId = 1;
			do
			{
				int size = Math.Min(PacketSize - 8, data.Length - offset);
				bool last = offset + size >= data.Length;
				byte[] packet = new byte[size + 8];
				packet[0] = 0x04;
				packet[1] = (byte)(last ? 0x01 : 0x00);
				packet[2] = (byte)((size + 8) >> 8);
				packet[3] = (byte)(size + 8);
				packet[5] = 0x33;
				packet[6] = packetId++;
				Array.Copy(data, offset, packet, 8, size);
				_stream.Write(packet, 0, packet.Length);
				offset += size;
			} while (offset < data.Length);
			_stream.Flush();
		}

		private void PreLogin(BinaryWriter w)
		{
			// Options VERSION, ENCRYPTION (not supported), INSTOPT, MARS, each an offset and length
			// (big-endian) into the data that follows the terminator.
			byte[][] options = { new byte[] { 11, 0, 0, 0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[] { 0 } };
			byte[] tokens = { 0, 1, 2, 4 };
			int offset = tokens.Length * 5 + 1;
			for (int i = 0; i < tokens.Length; i++)
			{
				w.Write(tokens[i]);
				w.Write((byte)(offset >> 8)); w.Write((byte)offset);
				w.Write((byte)0); w.Write((byte)options[i].Length);
				offset += options[i].Length;
			}
			w.Write((byte)0xFF);
			foreach (byte[] option in options)
				w.Write(option);
		}

		/// <summary>
		/// Every LOGIN7 is accepted without reading its user, password or database, unlike SQL
		/// Server, which checks them and ends a failed login with an error.
		/// </summary>
		private void Login(BinaryWriter w)
		{
			WriteEnvChange(w, 1, Unicode("documents"), Unicode("master"));
			WriteEnvChange(w, 7, Prefixed(Collation), new byte[] { 0 });
			WriteEnvChange(w, 4, Unicode(PacketSize.ToString()), Unicode(PacketSize.ToString()));
			// LOGINACK: SQL interface, TDS 7.4 (in network order), program name and version.
			byte[] name = Encoding.Unicode.GetBytes("SqlServerStandIn");
			w.Write((byte)0xAD);
			w.Write((ushort)(1 + 4 + 1 + name.Length + 4));
			w.Write((byte)1);
			w.Write(new byte[] { 0x74, 0x00, 0x00, 0x04 });
			w.Write((byte)(name.Length / 2));
			w.Write(name);
			w.Write(new byte[] { 11, 0, 0, 0 });
			WriteDone(w, 0xFD, 0, 0, 0);
		}

		private static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

		private static byte[] Unicode(string text)
		{
			byte[] bytes = Encoding.Unicode.GetBytes(text);
			byte[] result = new byte[bytes.Length + 1];
			result[0] = (byte)text.Length;
			bytes.CopyTo(result, 1);
			return result;
		}

		private static void SkipAllHeaders(BinaryReader r)
		{
			uint total = r.ReadUInt32();
			r.BaseStream.Position += total - 4;
		}

		private void TransactionRequest(BinaryReader r, BinaryWriter w)
		{
			SkipAllHeaders(r);
			ushort request = r.ReadUInt16();
			byte[] descriptor = BitConverter.GetBytes(_transactionId);
			if (request == 5)
			{
				_transactionId = Interlocked.Increment(ref _lastTransactionId);
				_undoLog = new ArrayList();
				WriteEnvChange(w, 8, Prefixed(BitConverter.GetBytes(_transactionId)), new byte[] { 0 });
			}
			else if (request == 7 || request == 8)
			{
				if (_undoLog != null && request == 8)
					_documents.Undo(_undoLog);
				_undoLog = null;
				WriteEnvChange(w, (byte)(request == 7 ? 9 : 10), new byte[] { 0 }, Prefixed(descriptor));
			}
			else
			{
				// Only begin, commit and rollback are handled. SQL Server also accepts other
				// transaction manager requests, such as save points, which get an error here.
				WriteError(w, new TdsError(40001, "Unsupported transaction request."));
				WriteDone(w, 0xFD, 0x0002, 0, 0);
				return;
			}
			WriteDone(w, 0xFD, 0, 0, 0);
		}

		private static byte[] Prefixed(byte[] value)
		{
			byte[] result = new byte[value.Length + 1];
			result[0] = (byte)value.Length;
			value.CopyTo(result, 1);
			return result;
		}

		private void Rpc(BinaryReader r, BinaryWriter w)
		{
			try
			{
				SkipAllHeaders(r);
				ushort nameLength = r.ReadUInt16();
				// A procedure given by its numeric ID, such as sp_executesql, is refused here,
				// while SQL Server accepts these IDs.
				if (nameLength == 0xFFFF)
					throw new TdsError(40002, "Procedures are called by name only.");
				string procedure = Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2));
				int dot = procedure.LastIndexOf('.');
				procedure = procedure.Substring(dot + 1).Trim('[', ']');
				r.ReadUInt16();
				Hashtable parameters = new Hashtable(StringComparer.OrdinalIgnoreCase);
				while (r.BaseStream.Position < r.BaseStream.Length)
				{
					string name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2));
					r.ReadByte();
					parameters[name] = ReadValue(r);
				}
				int count;
				ArrayList rows = _documents.Call(procedure, parameters, _undoLog, out count);
				if (rows != null)
				{
					WriteRows(w, rows);
					WriteDone(w, 0xFF, 0x0011, 0xC1, rows.Count);
				}
				else
					WriteDone(w, 0xFF, 0x0011, 0xC4, count);
				w.Write((byte)0x79);
				w.Write(0);
				WriteDone(w, 0xFE, 0, 0xE0, 0);
			}
			catch (TdsError error)
			{
				WriteError(w, error);
				WriteDone(w, 0xFE, 0x0002, 0xE0, 0);
			}
		}

		/// <summary>
		/// Reads a parameter value: INTN, or NVARCHAR of either form (length-prefixed, or PLP chunks
		/// for nvarchar(max)).
		/// </summary>
		private static object ReadValue(BinaryReader r)
		{
			byte type = r.ReadByte();
			if (type == 0x26)
			{
				r.ReadByte();
				byte length = r.ReadByte();
				if (length == 0) return null;
				if (length == 8) return (int)r.ReadInt64();
				return r.ReadInt32();
			}
			if (type == 0xE7 || type == 0xEF)
			{
				ushort maxLength = r.ReadUInt16();
				r.ReadBytes(5);
				if (maxLength != 0xFFFF)
				{
					ushort length = r.ReadUInt16();
					return length == 0xFFFF ? null : Encoding.Unicode.GetString(r.ReadBytes(length));
				}
				ulong total = r.ReadUInt64();
				if (total == ulong.MaxValue) return null;
				MemoryStream text = new MemoryStream();
				for (uint chunk = r.ReadUInt32(); chunk != 0; chunk = r.ReadUInt32())
					text.Write(r.ReadBytes((int)chunk), 0, (int)chunk);
				return Encoding.Unicode.GetString(text.ToArray());
			}
			// Only INTN and NVARCHAR parameters are read. SQL Server accepts many other parameter
			// types, which end the call with this error here.
			throw new TdsError(40003, string.Format("Parameter type 0x{0:X2} is not supported.", type));
		}

		private static void WriteRows(BinaryWriter w, ArrayList rows)
		{
			w.Write((byte)0x81);
			w.Write((ushort)Documents.Columns.Length);
			for (int i = 0; i < Documents.Columns.Length; i++)
			{
				w.Write(0u);
				if (i == 0)
				{
					w.Write((ushort)0x0010);
					w.Write((byte)0x38);
				}
				else
				{
					w.Write((ushort)0x0009);
					w.Write((byte)0xE7); w.Write((ushort)(i == 2 ? 8000 : 512)); w.Write(Collation);
				}
				w.Write(Unicode(Documents.Columns[i]));
			}
			foreach (object[] row in rows)
			{
				w.Write((byte)0xD1);
				w.Write((int)row[0]);
				for (int i = 1; i < row.Length; i++)
				{
					if (row[i] == null)
						w.Write((ushort)0xFFFF);
					else
					{
						byte[] bytes = Encoding.Unicode.GetBytes((string)row[i]);
						w.Write((ushort)bytes.Length);
						w.Write(bytes);
					}
				}
			}
		}

		private static void WriteEnvChange(BinaryWriter w, byte type, byte[] newValue, byte[] oldValue)
		{
			w.Write((byte)0xE3);
			w.Write((ushort)(1 + newValue.Length + oldValue.Length));
			w.Write(type);
			w.Write(newValue);
			w.Write(oldValue);
		}

		private static void WriteDone(BinaryWriter w, byte token, ushort status, ushort command, long count)
		{
			w.Write(token);
			w.Write(status);
			w.Write(command);
			w.Write(count);
		}

		private static void WriteError(BinaryWriter w, TdsError error)
		{
			byte[] message = Encoding.Unicode.GetBytes(error.Message);
			byte[] server = Unicode("SqlServerStandIn");
			w.Write((byte)0xAA);
			w.Write((ushort)(4 + 1 + 1 + 2 + message.Length + server.Length + 1 + 4));
			w.Write(error.Number);
			w.Write((byte)1);
			w.Write((byte)16);
			w.Write((ushort)(message.Length / 2));
			w.Write(message);
			w.Write(server);
			w.Write((byte)0);
			w.Write(0);
		}
	}
}
