/*
 * Holds SharedDB, PracticeDB and NonPomisDB connection strings plus a provider, and keeps
 * ConnectionString equal to the one chosen by DatabaseTypeToUse. Every constructor funnels into
 * the five-argument one, which stores the strings and then selects the active one. Setting
 * DatabaseTypeToUse copies the matching stored string into ConnectionString, and setting
 * ConnectionString writes back into the current type's slot.
 */
using System;

namespace BelriBex.Shared.DataAccess
{
	public class DataAccessInitializer
	{
		/// <summary>
		/// Active string, copied from whichever per-type field DatabaseTypeToUse selects.
		/// </summary>
		private string _connectionString;
		private string _nonPomisDBConnectionString;
		private string _sharedDBConnectionString;
		private string _practiceDBConnectionString;
		private DatabaseProvider _databaseProvider;
		private BelriBexDatabaseType _databaseTypeToUse;

		/// <summary>
		/// Starts with empty strings, DatabaseProvider.None and the NonPomis type, so
		/// ConnectionString is an empty string.
		/// </summary>
		public DataAccessInitializer()
			:this(string.Empty, string.Empty, string.Empty, DatabaseProvider.None, BelriBexDatabaseType.NonPomisDatabase)
		{ }

		/// <summary>
		/// The single string lands in the third (NonPomis) slot; shared and practice stay empty.
		/// </summary>
		public DataAccessInitializer(string nonPomisDBConnectionString, DatabaseProvider dbProvider)
			:this(string.Empty, string.Empty, nonPomisDBConnectionString, dbProvider, BelriBexDatabaseType.NonPomisDatabase)
		{ }

		public DataAccessInitializer(string sharedDBConnectionString, string practiceDBConnectionString,
			DatabaseProvider dbProvider, BelriBexDatabaseType databaseToUse)
			: this(sharedDBConnectionString, practiceDBConnectionString, string.Empty, dbProvider, databaseToUse)
		{ }

		public DataAccessInitializer(string sharedDBConnectionString, string practiceDBConnectionString,
			string nonPomisDBConnectionString, DatabaseProvider dbProvider, BelriBexDatabaseType databaseToUse)
		{
            _sharedDBConnectionString = sharedDBConnectionString;
            _practiceDBConnectionString = practiceDBConnectionString;
            _nonPomisDBConnectionString = nonPomisDBConnectionString;
			_databaseProvider = dbProvider;
			_databaseTypeToUse = databaseToUse;

			// Must run last, since it reads _databaseTypeToUse and the stored strings to fill
			// _connectionString.
			SetConnectionStringToUse();
		}

		public string ConnectionString
		{
			get { return _connectionString; }
			set
			{
				_connectionString = value;
				// Writing back means that switching the type away and back returns this value.
				SaveConnectionStringForCurrentDatabaseType();
			}
		}

		public string SharedDBConnectionString
		{
			get { return _sharedDBConnectionString; }
			// Does not refresh ConnectionString; the change appears there only after
			// DatabaseTypeToUse is set again.
			set { _sharedDBConnectionString = value; }
		}

		public string PracticeDBConnectionString
		{
			get { return _practiceDBConnectionString; }
			set { _practiceDBConnectionString = value; }
		}

		public string NonPomisDBConnectionString
		{
			get { return _nonPomisDBConnectionString; }
			set { _nonPomisDBConnectionString = value; }
		}

		public DatabaseProvider DatabaseProvider
		{
			get { return _databaseProvider; }
			set { _databaseProvider = value; }
		}

		public BelriBexDatabaseType DatabaseTypeToUse
		{
			get { return _databaseTypeToUse; }
			set 
			{
				_databaseTypeToUse = value;
				SetConnectionStringToUse();
			}
		}

		/// <summary>
		/// The aliases SharedDb and PracticeDb hit the same cases as their Pomis members; any other
		/// value, such as (BelriBexDatabaseType)5, throws ArgumentException.
		/// </summary>
		private void SetConnectionStringToUse()
		{
			switch (_databaseTypeToUse)
			{
				case BelriBexDatabaseType.NonPomisDatabase:
					_connectionString = _nonPomisDBConnectionString;
					break;
				case BelriBexDatabaseType.PracticePomisDatabase:
					_connectionString = _practiceDBConnectionString;
					break;
				case BelriBexDatabaseType.SharedPomisDatabase:
					_connectionString = _sharedDBConnectionString;
					break;
				default:
					throw new ArgumentException(string.Format("Invalid DatabaseTypeToUse argument: {0}", _databaseTypeToUse));
			}
		}

		/// <summary>
		/// Inverse of SetConnectionStringToUse, with the same cases and the same exception.
		/// </summary>
		private void SaveConnectionStringForCurrentDatabaseType()
		{
			switch (_databaseTypeToUse)
			{
				case BelriBexDatabaseType.NonPomisDatabase:
					_nonPomisDBConnectionString = _connectionString;
					break;
				case BelriBexDatabaseType.PracticePomisDatabase:
					_practiceDBConnectionString = _connectionString;
					break;
				case BelriBexDatabaseType.SharedPomisDatabase:
					_sharedDBConnectionString = _connectionString;
					break;
				default:
					throw new ArgumentException(string.Format("Invalid DatabaseTypeToUse argument: {0}", _databaseTypeToUse));
			}
		}
	}
}
