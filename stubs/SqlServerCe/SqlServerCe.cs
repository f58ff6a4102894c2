/*
 * Stand-in for SQL Server CE (System.Data.SqlServerCe) for 003_SmartDeviceApplication1 and
 * 009_Inventory: only the members they call. The work is handed to SQLite through Mono.Data.Sqlite:
 * the .sdf file is a SQLite database, the given SQL runs on it as written, except that SQL CE's
 * "+" between strings becomes SQLite's "||", and "?" parameters bind in order.
 * SqlCeReplication stands in for the merge-replication publisher: it exchanges rows with a local
 * SQLite publisher database, the file that the setting SQLCE_PUBLISHER_DB names (made from
 * northwind.sql, beside this library, when it does not exist yet).
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
	public class SqlCeConnection
	{
		internal readonly SqliteConnection Inner;
		readonly string fileName;

		public SqlCeConnection(string connectionString)
		{
			fileName = FilePath(connectionString);
			Inner = new SqliteConnection("Data Source=" + fileName);
		}

		// "Data Source = \dir\file.sdf" names a device path: here, the same path from the root.
		internal static string FilePath(string connectionString)
		{
			var source = Regex.Match(connectionString, @"Data Source\s*=\s*([^;]+)", RegexOptions.IgnoreCase).Groups[1].Value.Trim();
			return source.Replace('\\', '/');
		}

		// SQLite would make an empty database where SQL CE finds none.
		internal static void MustExist(string fileName)
		{
			if (!File.Exists(fileName))
				throw new SqlCeException("The database file cannot be found. [ " + fileName + " ]", 25046);
		}

		public void Open()
		{
			MustExist(fileName);
			SqlCeException.Run(() => Inner.Open());
		}

		internal void MustExist()
		{
			MustExist(fileName);
		}

		public void Close()
		{
			Inner.Close();
		}
	}

	public class SqlCeParameter
	{
		internal readonly string Name, SourceColumn;
		internal readonly DataRowVersion SourceVersion = DataRowVersion.Current;

		/// <summary>
		/// The type and size are dropped here, and only the name and source column are kept; SQL
		/// CE's SqlCeParameter keeps both as its SqlDbType and Size.
		/// </summary>
		public SqlCeParameter(string name, SqlDbType type, int size, string sourceColumn)
		{
			Name = name;
			SourceColumn = sourceColumn;
		}

		/// <summary>
		/// Nullability, precision, scale and value are ignored here; SQL CE's constructor stores
		/// each of them on the parameter.
		/// </summary>
		public SqlCeParameter(string name, SqlDbType type, int size, bool isNullable, byte precision, byte scale, string sourceColumn, DataRowVersion sourceVersion, object value)
			: this(name, type, size, sourceColumn)
		{
			SourceVersion = sourceVersion;
		}
	}

	public class SqlCeParameterCollection
	{
		internal readonly List<SqlCeParameter> Items = new List<SqlCeParameter>();

		public SqlCeParameter Add(SqlCeParameter parameter)
		{
			Items.Add(parameter);
			return parameter;
		}
	}

	public class SqlCeCommand
	{
		public string CommandText;
		public SqlCeConnection Connection;
		public readonly SqlCeParameterCollection Parameters = new SqlCeParameterCollection();

		public SqlCeCommand() { }
		public SqlCeCommand(string commandText) { CommandText = commandText; }
		public SqlCeCommand(string commandText, SqlCeConnection connection) { CommandText = commandText; Connection = connection; }

		internal SqliteCommand ToSqlite()
		{
			var sql = Regex.Replace(CommandText, @"\s\+\s*(?=')|(?<=')\s*\+\s", " || ");
			var command = new SqliteCommand(sql, Connection.Inner);
			foreach (var p in Parameters.Items)
				command.Parameters.Add(new SqliteParameter { SourceColumn = p.SourceColumn, SourceVersion = p.SourceVersion });
			return command;
		}

		public SqlCeDataReader ExecuteReader()
		{
			return new SqlCeDataReader(SqlCeException.Run(() => ToSqlite().ExecuteReader()));
		}
	}

	public class SqlCeDataReader
	{
		readonly SqliteDataReader inner;

		internal SqlCeDataReader(SqliteDataReader inner) { this.inner = inner; }

		public bool Read() { return inner.Read(); }
		public object this[string name] { get { return inner[name]; } }
		public void Close() { inner.Close(); }
	}

	public class SqlCeDataAdapter
	{
		public SqlCeCommand SelectCommand, UpdateCommand;

		SqliteDataAdapter ToSqlite()
		{
			var adapter = new SqliteDataAdapter(SelectCommand.ToSqlite());
			if (UpdateCommand != null)
				adapter.UpdateCommand = UpdateCommand.ToSqlite();
			return adapter;
		}

		public int Fill(DataSet dataSet, string table)
		{
			SelectCommand.Connection.MustExist();
			return SqlCeException.Run(() => ToSqlite().Fill(dataSet, table));
		}

		public int Update(DataSet dataSet, string table)
		{
			return SqlCeException.Run(() => ToSqlite().Update(dataSet, table));
		}
	}

	public class SqlCeError
	{
		/// <summary>
		/// Every error here gets this same HResult and Source, zero numeric parameters and blank
		/// string parameters, where SQL CE fills them for each error.
		/// </summary>
		public int HResult = unchecked((int)0x80004005), NativeError;
		public string Message, Source = "Microsoft SQL Server 2000 Windows CE Edition";
		public int[] NumericErrorParameters = new int[3];
		public string[] ErrorParameters = { "", "", "" };
	}

	public class SqlCeErrorCollection : IEnumerable
	{
		readonly List<SqlCeError> errors = new List<SqlCeError>();

		/// <summary>
		/// Holds exactly one error; SQL CE's collection can hold several.
		/// </summary>
		internal SqlCeErrorCollection(SqlCeError error) { errors.Add(error); }

		public int Count { get { return errors.Count; } }
		public IEnumerator GetEnumerator() { return errors.GetEnumerator(); }
	}

	public class SqlCeException : Exception
	{
		public readonly SqlCeErrorCollection Errors;
		public readonly int NativeError;

		public SqlCeException(string message, int nativeError) : base(message)
		{
			NativeError = nativeError;
			Errors = new SqlCeErrorCollection(new SqlCeError { Message = message, NativeError = nativeError });
		}

		internal static T Run<T>(Func<T> work)
		{
			try
			{
				return work();
			}
			catch (SqliteException ex)
			{
				// NativeError then carries SQLite's error code, not one of SQL CE's native error
				// numbers.
				throw new SqlCeException(ex.Message, (int)ex.ErrorCode);
			}
		}

		internal static void Run(Action work)
		{
			Run(() => { work(); return 0; });
		}
	}

	public enum AddOption { ExistingDatabase, CreateDatabase }

	public class SqlCeReplication : IDisposable
	{
		/// <summary>
		/// None of these is read here, while SQL CE's replication uses them to reach and log in to
		/// the publisher.
		/// </summary>
		public string Publisher, PublisherLogin, PublisherPassword, PublisherDatabase, Publication;
		public string InternetUrl, InternetLogin, InternetPassword;
		public string Subscriber, SubscriberConnectionString;
		public int PublisherChanges, PublisherConflicts, SubscriberChanges;

		/// <summary>
		/// With ExistingDatabase this does nothing, whereas SQL CE records the subscription in that
		/// database.
		/// </summary>
		public void AddSubscription(AddOption option)
		{
			var path = SqlCeConnection.FilePath(SubscriberConnectionString);
			if (option == AddOption.CreateDatabase)
			{
				if (File.Exists(path))
					throw new SqlCeException("The database file already exists. [ " + path + " ]", 25114);
				Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(path)));
				SqliteConnection.CreateFile(path);
			}
		}

		static string PublisherFile()
		{
			var path = Environment.GetEnvironmentVariable("SQLCE_PUBLISHER_DB");
			if (string.IsNullOrEmpty(path))
				throw new SqlCeException("No publisher is set: SQLCE_PUBLISHER_DB names none.", 28037);
			if (!File.Exists(path))
				using (var db = new SqliteConnection("Data Source=" + path))
				{
					db.Open();
					var script = Path.Combine(Path.GetDirectoryName(typeof(SqlCeReplication).Assembly.Location), "northwind.sql");
					new SqliteCommand(File.ReadAllText(script), db).ExecuteNonQuery();
				}
			return path;
		}

		// Merges every publisher table with the subscriber's copy. Each side's change is judged
		// against the rows of the last synchronization, kept in the subscriber as __sync_<table>;
		// a row changed on both sides differently is a conflict, and the publisher's row wins.
		public void Synchronize()
		{
			PublisherChanges = PublisherConflicts = SubscriberChanges = 0;
			var path = SqlCeConnection.FilePath(SubscriberConnectionString);
			SqlCeConnection.MustExist(path);
			var publisher = PublisherFile();
			using (var db = new SqliteConnection("Data Source=" + path))
			{
				db.Open();
				SqlCeException.Run(() => Exec(db, "ATTACH DATABASE '" + publisher.Replace("'", "''") + "' AS pub"));
				using (var tx = db.BeginTransaction())
				{
					foreach (var row in Query(db, "SELECT name, sql FROM pub.sqlite_master WHERE type = 'table'"))
						Merge(db, (string)row[0], (string)row[1]);
					tx.Commit();
				}
			}
		}

		void Merge(SqliteConnection db, string table, string createSql)
		{
			if (Query(db, "SELECT name FROM main.sqlite_master WHERE type = 'table' AND name = '" + table + "'").Count == 0)
			{
				Exec(db, createSql);
				Exec(db, "CREATE TABLE \"__sync_" + table + "\" AS SELECT * FROM main.\"" + table + "\" WHERE 0");
			}
			var sub = Rows(db, "main.\"" + table + "\"");
			var pub = Rows(db, "pub.\"" + table + "\"");
			var last = Rows(db, "main.\"__sync_" + table + "\"");
			var keys = new SortedSet<string>(sub.Keys);
			keys.UnionWith(pub.Keys);
			keys.UnionWith(last.Keys);
			foreach (var key in keys)
			{
				object[] s, p, l;
				sub.TryGetValue(key, out s);
				pub.TryGetValue(key, out p);
				last.TryGetValue(key, out l);
				bool subChanged = !Same(s, l), pubChanged = !Same(p, l);
				if (subChanged && pubChanged && !Same(s, p))
				{
					PublisherConflicts++;
					Put(db, "main.\"" + table + "\"", key, s, p);
				}
				else if (subChanged)
				{
					SubscriberChanges++;
					Put(db, "pub.\"" + table + "\"", key, p, s);
				}
				else if (pubChanged)
				{
					PublisherChanges++;
					Put(db, "main.\"" + table + "\"", key, s, p);
				}
			}
			Exec(db, "DELETE FROM main.\"__sync_" + table + "\"");
			Exec(db, "INSERT INTO main.\"__sync_" + table + "\" SELECT * FROM main.\"" + table + "\"");
		}

		static bool Same(object[] a, object[] b)
		{
			if (a == null || b == null)
				return a == b;
			for (int i = 0; i < a.Length; i++)
				if (!Equals(Convert.ToString(a[i]), Convert.ToString(b[i])))
					return false;
			return true;
		}

		// Makes the row keyed by key in target hold wanted (none: deleted); the key is the first column.
		static void Put(SqliteConnection db, string target, string key, object[] had, object[] wanted)
		{
			var keyColumn = Query(db, "SELECT * FROM " + target + " LIMIT 0", true)[0];
			if (had != null)
			{
				var delete = new SqliteCommand("DELETE FROM " + target + " WHERE \"" + keyColumn[0] + "\" = ?", db);
				delete.Parameters.Add(new SqliteParameter { Value = had[0] });
				delete.ExecuteNonQuery();
			}
			if (wanted != null)
			{
				var insert = new SqliteCommand("INSERT INTO " + target + " VALUES (" + string.Join(", ", Array.ConvertAll(wanted, v => "?")) + ")", db);
				foreach (var value in wanted)
					insert.Parameters.Add(new SqliteParameter { Value = value });
				insert.ExecuteNonQuery();
			}
		}

		static Dictionary<string, object[]> Rows(SqliteConnection db, string table)
		{
			var rows = new Dictionary<string, object[]>();
			foreach (var row in Query(db, "SELECT * FROM " + table))
				rows[Convert.ToString(row[0])] = row;
			return rows;
		}

		static List<object[]> Query(SqliteConnection db, string sql, bool names = false)
		{
			var rows = new List<object[]>();
			using (var reader = new SqliteCommand(sql, db).ExecuteReader())
			{
				if (names)
				{
					var columns = new object[reader.FieldCount];
					for (int i = 0; i < columns.Length; i++)
						columns[i] = reader.GetName(i);
					rows.Add(columns);
				}
				while (reader.Read())
				{
					var row = new object[reader.FieldCount];
					reader.GetValues(row);
					rows.Add(row);
				}
			}
			return rows;
		}

		static void Exec(SqliteConnection db, string sql)
		{
			new SqliteCommand(sql, db).ExecuteNonQuery();
		}

		/// <summary>
		/// Empty: nothing is released, unlike SQL CE, whose Dispose frees the replication object's
		/// resources.
		/// </summary>
		public void Dispose() { }
	}
}
