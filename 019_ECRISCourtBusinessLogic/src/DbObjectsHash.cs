using System;
using System.Data;

namespace ECRIS.Court.BusinessLogic
{
    /// <summary>
    /// Typed DataSet of the hash list decrypted from dbobjects.dat: table Hashes holds one row per
    /// database object (ObjectName, ObjectType) with the MD5 Hash of its whitespace-free code.
    /// </summary>
    public class DbObjectsHash : DataSet
    {
        private HashesDataTable _hashes = new HashesDataTable();

        public DbObjectsHash()
        {
            DataSetName = "DbObjectsHash";
            Tables.Add(_hashes);
        }

        public HashesDataTable Hashes
        {
            get { return _hashes; }
        }

        public class HashesDataTable : DataTable
        {
            public HashesDataTable() : base("Hashes")
            {
                DataColumn name = Columns.Add("ObjectName", typeof(string));
                DataColumn type = Columns.Add("ObjectType", typeof(string));
                Columns.Add("Hash", typeof(string));
                PrimaryKey = new DataColumn[] { name, type };
            }

            /// <summary>
            /// Returns null when the object is not in the list.
            /// </summary>
            public HashesRow FindByObjectNameObjectType(string objectName, string objectType)
            {
                return (HashesRow)Rows.Find(new object[] { objectName, objectType });
            }

            protected override Type GetRowType()
            {
                return typeof(HashesRow);
            }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new HashesRow(builder);
            }
        }

        public class HashesRow : DataRow
        {
            internal HashesRow(DataRowBuilder builder) : base(builder) { }

            public string Hash
            {
                get { return (string)this["Hash"]; }
            }
        }
    }
}
