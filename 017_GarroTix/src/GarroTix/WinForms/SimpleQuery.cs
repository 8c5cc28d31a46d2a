using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;

namespace GarroTix.WinForms
{
	/// <summary>An MDX query that FastLoader runs on its own thread; Result holds the grid XML it gives.</summary>
	public interface ISimpleQuery
	{
		string Server { get; }
		string Database { get; }
		string Cube { get; }
		string MDX { get; }
		/// <summary>"ORACLE", or a ConnectionString set, makes FastLoader use ConnectionString as it is.</summary>
		string ServerType { get; set; }
		string ConnectionString { get; set; }
		MemoryStream Result { get; set; }
	}

	public class SimpleQuery : ISimpleQuery
	{
		public SimpleQuery(string server, string database, string cube, string mdx)
		{
			Server = server;
			Database = database;
			Cube = cube;
			MDX = mdx;
		}

		public string Server { get; private set; }
		public string Database { get; private set; }
		public string Cube { get; private set; }
		public string MDX { get; private set; }
		public string ServerType { get; set; }
		public string ConnectionString { get; set; }
		public MemoryStream Result { get; set; }
	}

	/// <summary>The FastLoader threads still running, by the id of the preview they fill.</summary>
	public sealed class SimpleThreadQueue
	{
		public static readonly SimpleThreadQueue Instance = new SimpleThreadQueue();

		public readonly Dictionary<Guid, Thread> Tredovi = new Dictionary<Guid, Thread>();

		private SimpleThreadQueue()
		{
		}

		/// <summary>Stops the preview's thread, if it still runs, and forgets it.</summary>
		public void Kill(Guid id)
		{
			Thread t;
			lock (Tredovi)
			{
				if (!Tredovi.TryGetValue(id, out t)) return;
				Tredovi.Remove(id);
			}
			if (t.IsAlive) t.Abort();
		}

		public void KillRange(IEnumerable<Guid> ids)
		{
			foreach (Guid id in ids) Kill(id);
		}
	}
}
