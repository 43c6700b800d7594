/*
 * Checks two shared helpers. A changeable collection whose updater forbids inserts must refuse Add
 * with a SecurityException and stay empty, and null items are refused even with no updater.
 * DataHelper must map DBNull and null to a given or zero default when reading, and null to DBNull
 * when writing.
 */
using System;
using System.Security;
using QuabeTro.ComponentModel;
using QuabeTro.Data;
using Xunit;

namespace QuabeTro.Common.Tests
{
	class ReadOnlyUpdater : CollectionUpdaterBase
	{
		/// <summary>
		/// Only the first of the four flags is false, and the test expects that alone to turn off
		/// IsInsertAllowed and make Add throw.
		/// </summary>
		public ReadOnlyUpdater() : base(false, true, true, true) {}
	}

	class Names : ChangeableCollectionBase
	{
		public Names() {}
		public Names(ICollectionUpdater updater) : base(updater) {}
		public int Add(string name) { return List.Add(name); }
	}

	public class CollectionAndDataTests
	{
		[Fact]
		public void UpdaterForbidsInsertAndNullItemsAreRefused()
		{
			Names names = new Names(new ReadOnlyUpdater());
			SecurityException ex = Assert.Throws<SecurityException>(() => names.Add("a"));
			Assert.Equal("The operation is not allowed on this collection.", ex.Message);
			Assert.Equal(0, names.Count);
			Assert.False(names.IsInsertAllowed);
			Assert.Throws<ArgumentNullException>(() => new Names().Add(null));
		}

		[Fact]
		public void DataHelperConverts()
		{
			Assert.Equal(7, DataHelper.IntFromDB(DBNull.Value, 7));
			Assert.Equal(0, DataHelper.IntFromDB(DBNull.Value));
			Assert.Equal(5, DataHelper.IntFromDB(5));
			// A boxed long is expected to be refused rather than narrowed to int.
			Assert.Throws<InvalidCastException>(() => DataHelper.IntFromDB(5L));
			Assert.Equal("", DataHelper.StringFromDB(null));
			Assert.Equal("d", DataHelper.StringFromDB(DBNull.Value, "d"));
			Assert.Equal("5", DataHelper.StringFromDB(5));
			Assert.Equal(DBNull.Value, DataHelper.StringToDB(null));
			Assert.Equal("", DataHelper.StringToDB(""));
		}
	}
}
