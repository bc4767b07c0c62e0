/*
 * Moves court data between SQL Server and DataSets as laid out by an XML configuration whose root
 * must be Configurare and whose children, named after tables, hold a fields node first and a
 * params node second. SelectCourtData walks those table nodes, picks each node's SQL (for address
 * nodes, by the DossierParts flags), and fills one new DataSet on Connection, binding PresetParam
 * values as query parameters. SmartInsert inserts each configured table of FilledDataSet inside
 * Transaction. When a table has a publishAs field, the identity values SQL Server assigns are
 * captured per row and written into the linkTo columns of other tables before those tables are
 * inserted. Stream must be set before either entry point, because both load the configuration from
 * it.
 */
using System;
using System.IO;
using System.Xml;
using System.Text;
using System.Data;
using System.Collections;
using System.Data.SqlClient;

namespace ECRIS.Court.BusinessLogic
{
	/// <summary>
	/// Reads and writes court data as described by an XML table configuration.
	/// </summary>
	public class CourtXmlHelper
	{
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Maps each parent row's original key, as a string, to the identity SQL Server assigned to
        /// that row, also as a string; it is refilled for every table that has a publishAs field.
        /// </summary>
        private Hashtable _originalKeyNewKey;
        /// <summary>
        /// Attribute names read on field nodes: publishAs marks the identity column whose new
        /// values are shared, and linkTo marks a column that receives them.
        /// </summary>
        private const string PUBLISH_AS = "publishAs";
        private const string LINK_TO = "linkTo";

        private MemoryStream _stream;
        public MemoryStream Stream
        {
            get { return _stream; }
            // Rewinds to the start because loading reads from the current position, so assign
            // Stream again before loading a second time.
            set
            {
                _stream = value;
                _stream.Position = 0;
            }
        }
		private SqlTransaction _transaction;
		public SqlTransaction Transaction
		{
			get { return _transaction; }
			set { _transaction = value; }
		}
        /// <summary>
        /// Used only by the private SelectCourtData for reads; inserts use Transaction instead.
        /// </summary>
        private SqlConnection _connection;
        public SqlConnection Connection
        {
            get { return _connection; }
            set { _connection = value; }
        }
        private XmlDocument _documentXml;
		public XmlDocument DocumentXml
		{
			get { return _documentXml; }
			set { _documentXml = value; }
		}
		/// <summary>
		/// Root of the loaded configuration, set by Insert and SelectCourtData before
		/// FindXmlTableTag and ReplaceValueInDataSet read it.
		/// </summary>
		private XmlNode _documentElement;
		/// <summary>
		/// Source rows for SmartInsert; ReplaceValueInDataSet overwrites linkTo columns in these
		/// tables in place.
		/// </summary>
		private DataSet _filledDataSet;
		public DataSet FilledDataSet
		{
			get { return _filledDataSet; }
			set { _filledDataSet = value; }
		}
		/// <summary>
		/// publishAs value of the table being inserted; FindAttribute compares linkTo values
		/// against it, so it must be set before any linkTo lookup.
		/// </summary>
		private string _attributePublishAs;

		/// <summary>
		/// Column name found by the latest linkTo lookup, reused for every row of that table.
		/// </summary>
		private string _fieldNameLinkTo;
		/// <summary>
		/// Column holding each parent row's original key, both for seeding the key map and inside
		/// dapt_RowUpdated.
		/// </summary>
		private string _fieldIdentityName;
		/// <summary>
		/// Tells dapt_RowUpdated whether to record new identities for the table now being inserted.
		/// </summary>
		private bool _isIdentity;
				
		/// <summary>
		/// Created anew by each public SelectCourtData call and filled one table per configuration
		/// node.
		/// </summary>
		private DataSet _preparedDataSet;
		/// <summary>
		/// Keys are compared with a node's part attribute and with "Partes" and "Participants";
		/// values go through Convert.ToBoolean.
		/// </summary>
		private Hashtable _dossierParts;
		public Hashtable DossierParts
		{
			get { return _dossierParts; }
			set { _dossierParts = value; }
		}
		/// <summary>
		/// Values are looked up by parameter name; a name absent from the Hashtable yields null.
		/// </summary>
		private Hashtable _presetParam;
		public Hashtable PresetParam
		{
			get { return _presetParam; }
			set { _presetParam = value; }
		}
		
		/// <summary>
		/// Constructor
		/// </summary>
		public CourtXmlHelper()
		{
			_documentXml = new XmlDocument();
			_originalKeyNewKey = new Hashtable();
		}
		
		/// <summary>
		/// Method to insert data in the database
		/// </summary>
        public void SmartInsert()
        {
            Insert();
        }

		/// <summary>
		/// Tables are inserted in DataSet order, so a table whose linkTo column points at another
		/// table's publishAs receives the new keys only if that other table comes earlier.
		/// </summary>
		private void Insert()
		{
			_documentXml.Load(Stream);
			_documentElement = _documentXml.DocumentElement;
			// Rejects any configuration whose root element is not named Configurare before
			// anything is written.
			if (_documentElement.Name != "Configurare")
				throw new XmlException("xml file is not valid");
            foreach (DataTable dtab in _filledDataSet.Tables)
            {
                // DataSet tables with no matching configuration node are skipped and never
                // inserted.
                XmlNode nodeTable = FindXmlTableTag(dtab.TableName);
                if (nodeTable != null)
                {
                    _attributePublishAs = FindAttribute(nodeTable, PUBLISH_AS, out _fieldIdentityName);
                    if (_attributePublishAs != string.Empty)
                    {
                        // Seeds the map with each row's current key and an empty value, e.g. rows
                        // with id 1 and 2 give {"1": "", "2": ""}; Hashtable.Add throws
                        // ArgumentException if two rows share a key.
                        _originalKeyNewKey.Clear();
                        foreach (DataRow drow in dtab.Rows)
                        {
                            _originalKeyNewKey.Add(drow[_fieldIdentityName].ToString(), string.Empty);
                        }
                        // Set before InsertValue so the RowUpdated handler records identities for
                        // this table only.
                        _isIdentity = true;
                        InsertValue(dtab, nodeTable);
                        // Runs after the inserts so that the map already holds the new identities.
                        ReplaceValueInDataSet();
                    }
                    else
                    {
                        _isIdentity = false;
                        InsertValue(dtab, nodeTable);
                    }
                }
            }
		}

        /// <summary>
        /// Update issues the INSERT once per Added row, taking each parameter value from the column
        /// named as that parameter's SourceColumn.
        /// </summary>
        private void InsertValue(DataTable dtab, XmlNode tblNode)
        {
            using (SqlDataAdapter dapt = new SqlDataAdapter())
            {
                SqlCommand cmdInsert = PrepareInsertStatement(tblNode);
                dapt.TableMappings.Add("Table", dtab.TableName);
                dapt.InsertCommand = cmdInsert;
                dapt.InsertCommand.Connection = _transaction.Connection;
                
                dapt.InsertCommand.Transaction = _transaction;
                try
                {
                    // The handler is attached only around Update, so identities are captured row
                    // by row while that table is being inserted.
                    dapt.RowUpdated += new SqlRowUpdatedEventHandler(dapt_RowUpdated);
                    dapt.Update(dtab);
                    dapt.RowUpdated -= new SqlRowUpdatedEventHandler(dapt_RowUpdated);
                }
                catch (SqlException ex)
                {
                    // Logs the SqlException and rethrows it as an ApplicationException that names
                    // the table; other exception types propagate unchanged.
                    log.Error("Insert error -> Table: " + dtab.TableName + Environment.NewLine, ex);
                    throw new ApplicationException("Table: " + dtab.TableName + Environment.NewLine + ex.ToString());
                }
            }
        }
		
		/// <summary>
		/// Scans every DataSet table for a linkTo field equal to the current publishAs. For
		/// example, with publishAs "dosar" on Dosar.id and a linkTo "dosar" on Parte.id_dosar,
		/// where Dosar row 1 was inserted as 345, every Parte row with id_dosar 1 becomes "345".
		/// Rows whose value is not a key are left alone. A key that got no identity passes on its
		/// empty string.
		/// </summary>
		private void ReplaceValueInDataSet()
		{
            foreach (DataTable dtab in _filledDataSet.Tables)
            {
                string attributeLinkTo = string.Empty;
                XmlNode nodeTable = FindXmlTableTag(dtab.TableName);
                if (nodeTable != null)
                {
                    attributeLinkTo = FindAttribute(nodeTable, LINK_TO, out _fieldNameLinkTo);
                    // For tables without a matching linkTo, the lookup returns either an empty
                    // string or a different linkTo value, so they are never touched.
                    if (_attributePublishAs == attributeLinkTo)
                    {
                        foreach (DataRow drow in dtab.Rows)
                        {
                            if (_originalKeyNewKey.ContainsKey(drow[_fieldNameLinkTo].ToString()))
                            {
                                // The value is read as a string key and written back as the
                                // identity string, so the column must accept a string conversion.
                                drow.BeginEdit();
                                drow[_fieldNameLinkTo] = _originalKeyNewKey[drow[_fieldNameLinkTo].ToString()];
                                drow.EndEdit();
                            }
                        }
                    }
                }
            }
		}
		
		/// <summary>
		/// Returns the first direct child of the root whose name equals the table name exactly,
		/// case included, or null when none matches.
		/// </summary>
		private XmlNode FindXmlTableTag(string tableName)
		{
			try
			{
				XmlNode resultNode = null;
				foreach(XmlNode nodeTable in _documentElement.ChildNodes)
				{
					if (tableName == nodeTable.Name)
					{
						resultNode = nodeTable;
						break;
					}
				}
				return resultNode;
			}
			catch(XmlException)
			{
				throw;
			}
		}
		
		/// <summary>
		/// Looks only at the table node's first child and only if it is named fields (any case).
		/// For publishAs it returns the first such field's value and its name. For linkTo it stops
		/// at the field whose value equals _attributePublishAs and returns its name. If none
		/// matches, the result is the last linkTo value seen and fieldName stays empty.
		/// </summary>
		private string FindAttribute(XmlNode tblNode, string attributeName, out string fieldName)
		{
			string result = string.Empty;
			fieldName = string.Empty;
			XmlNode nodeFields = tblNode.ChildNodes[0];
			if (nodeFields.Name.ToLower() == "fields")
			{
				foreach(XmlNode nodeField in nodeFields.ChildNodes)
				{
					if (nodeField.Attributes[attributeName] != null)
					{
						result = nodeField.Attributes[attributeName].Value;
						if (attributeName == PUBLISH_AS)
						{
							// The matched field must also carry a name attribute.
							fieldName = nodeField.Attributes["name"].Value;
							break;
						}
						else if (attributeName == LINK_TO)
						{
							if (result == _attributePublishAs)
							{
								fieldName = nodeField.Attributes["name"].Value;
								break;
							}
						}
					}
				}
			}
			return result;
		}

        private SqlCommand PrepareInsertStatement(XmlNode tblNode)
        {
            StringBuilder insertCmdText = new StringBuilder();
            StringBuilder addInsertCmdText = new StringBuilder();
            StringBuilder addValueCmdText = new StringBuilder();
            insertCmdText.AppendFormat("INSERT INTO {0} ", tblNode.Name);

            SqlCommand cmdInsert = new SqlCommand();
            XmlNode nodeFields = tblNode.ChildNodes[0];
            foreach (XmlNode nodeField in nodeFields.ChildNodes)
            {
                string fieldName = string.Empty;
                string fieldLength = string.Empty;
                if (nodeField.Attributes["name"] != null)
                    fieldName = nodeField.Attributes["name"].Value;
                if (nodeField.Attributes["length"] != null)
                    fieldLength = nodeField.Attributes["length"].Value;
                if (nodeField.Attributes[LINK_TO] != null)
                    fieldName = nodeField.Attributes["name"].Value;
                // Identity columns marked publishAs are neither listed nor given a parameter.
                if (nodeField.Attributes[PUBLISH_AS] == null)
                {
                    if (string.IsNullOrEmpty(fieldName) || string.IsNullOrEmpty(fieldLength))
                    {
                        cmdInsert.Dispose();
                        return null;
                    }
                    else
                    {
                        // The first column has no separator, and each later one is prefixed with a
                        // comma, so the lists never start with one.
                        if (addInsertCmdText.Length == 0)
                            addInsertCmdText.AppendFormat("{0}", fieldName);
                        else
                            addInsertCmdText.AppendFormat(", {0} ", fieldName);

                        if (addValueCmdText.Length == 0)
                            addValueCmdText.AppendFormat("@{0}", fieldName);
                        else
                            addValueCmdText.AppendFormat(", @{0}", fieldName);

                        // SourceColumn is the field name, which binds the parameter to the
                        // DataTable column of that name. The length must parse as an integer and
                        // the type attribute must exist.
                        SqlParameter prm = new SqlParameter("@" + fieldName,
                                                GetType(nodeField.Attributes["type"].Value),
                                                Convert.ToInt32(fieldLength), fieldName);
                        cmdInsert.Parameters.Add(prm);
                    }
                }
            }
            // Both lists follow field order, so column n always lines up with parameter n.
            insertCmdText.AppendFormat("({0}) VALUES ({1})", addInsertCmdText.ToString(), addValueCmdText.ToString());
            cmdInsert.CommandText = insertCmdText.ToString();
            return cmdInsert;
        }

        /// <summary>
        /// Maps a configured SQL type name, in any case, to SqlDbType; for example "NVARCHAR" gives
        /// NVarChar.
        /// </summary>
        private SqlDbType GetType(string sqlTip)
        {
            switch (sqlTip.ToLower())
            {
                case "int":
                    {
                        return SqlDbType.Int;
                    }
                case "bigint":
                    {
                        return SqlDbType.BigInt;
                    }
                case "datetime":
                    {
                        return SqlDbType.DateTime;
                    }
                case "varchar":
                    {
                        return SqlDbType.VarChar;
                    }
                case "text":
                    {
                        return SqlDbType.Text;
                    }
                case "tinyint":
                    {
                        return SqlDbType.TinyInt;
                    }
                case "image":
                    {
                        return SqlDbType.Image;
                    }
                case "char":
                    {
                        return SqlDbType.Char;
                    }
                case "timestamp":
                    {
                        return SqlDbType.Timestamp;
                    }
                case "variant":
                    {
                        return SqlDbType.Variant;
                    }
                case "varbinary":
                    {
                        return SqlDbType.VarBinary;
                    }
                case "uniqueidentifier":
                    {
                        return SqlDbType.UniqueIdentifier;
                    }
                case "smallmoney":
                    {
                        return SqlDbType.SmallMoney;
                    }
                case "smallint":
                    {
                        return SqlDbType.SmallInt;
                    }
                case "smalldatetime":
                    {
                        return SqlDbType.SmallDateTime;
                    }
                case "nvarchar":
                    {
                        return SqlDbType.NVarChar;
                    }
                case "binary":
                    {
                        return SqlDbType.Binary;
                    }
                case "bit":
                    {
                        return SqlDbType.Bit;
                    }
                case "decimal":
                    {
                        return SqlDbType.Decimal;
                    }
                case "real":
                    {
                        return SqlDbType.Real;
                    }
                case "nchar":
                    {
                        return SqlDbType.NChar;
                    }
                case "ntext":
                    {
                        return SqlDbType.NText;
                    }
                case "float":
                    {
                        return SqlDbType.Float;
                    }
                // Any type name not listed, including a misspelling, falls back to BigInt.
                default:
                    {
                        return SqlDbType.BigInt;
                    }
            }
        }

        private object GetIdentity(SqlTransaction transaction)
        {
            SqlCommand cmd = new SqlCommand("SELECT @@IDENTITY", transaction.Connection, transaction);
            try
            {
                return cmd.ExecuteScalar();
            }
            catch (SqlException)
            {
                throw;
            }
        }

        /// <summary>
        /// Builds from the fields node one command that updates a row when its primary key already
        /// exists and inserts it otherwise. The command becomes both InsertCommand and
        /// UpdateCommand of SqlAdapter. It then fills dataSet through SqlAdapter's SelectCommand,
        /// built from cmdText and the params node.
        /// </summary>
        private void FillGenericTable(string tableName, string cmdText, Hashtable presetParam,
            XmlNode nodeTable, DataSet dataSet, SqlDataAdapter SqlAdapter)
        {

            log.DebugFormat("FillGenericTable for table: {0}", tableName);

            StringBuilder selectCmdText = new StringBuilder();
            StringBuilder insertCmdText = new StringBuilder();
            StringBuilder addInsertCmdText = new StringBuilder();
            StringBuilder addValueCmdText = new StringBuilder();

            StringBuilder updateSetCmdText = new StringBuilder();
            StringBuilder addUpdateSetCmdText = new StringBuilder();
            StringBuilder updateWhereCmdText = new StringBuilder();
            StringBuilder paramSQLStatement = new StringBuilder();

            string setIdentityInsert = string.Empty;

            // Nothing happens unless the table name and SQL text are non-empty and the node has at
            // least two children, fields then params.
            if (tableName.Length != 0 && cmdText.Length != 0 && nodeTable.ChildNodes.Count >= 2)
            {
                SqlAdapter.TableMappings.Add("Table", tableName);
                SqlCommand cmdSql = new SqlCommand();

                cmdSql.Connection = _transaction.Connection;

                selectCmdText.Append("SELECT ");
                insertCmdText.AppendFormat("INSERT INTO {0} ", tableName);
                updateSetCmdText.AppendFormat("UPDATE {0} SET ", tableName);

                XmlNode nodeFields = nodeTable.ChildNodes[0];
                XmlNode nodeParams = nodeTable.ChildNodes[1];

                if (nodeFields.Name.ToLower() == "fields")
                {
                    foreach (XmlNode nodeField in nodeFields.ChildNodes)
                    {
                        string fieldName = string.Empty;
                        string fieldLength = string.Empty;
                        string sPrimaryKey = string.Empty;
                        if (nodeField.Attributes["name"] != null)
                            fieldName = nodeField.Attributes["name"].Value;
                        if (nodeField.Attributes["length"] != null)
                            fieldLength = nodeField.Attributes["length"].Value;
                        if (nodeField.Attributes["primaryKey"] != null)
                            sPrimaryKey = nodeField.Attributes["primaryKey"].Value;
                        if (nodeField.Attributes[LINK_TO] != null)
                            fieldName = nodeField.Attributes["name"].Value;

                        // Any field lacking a name or length ends the method before Fill, so no
                        // rows are loaded for this table.
                        if (string.IsNullOrEmpty(fieldName) || string.IsNullOrEmpty(fieldLength))
                        {
                            cmdSql.Dispose();
                            return;
                        }
                        else
                        {
                            if (addInsertCmdText.Length == 0)
                                addInsertCmdText.AppendFormat("{0}", fieldName);
                            else
                                addInsertCmdText.AppendFormat(", {0} ", fieldName);

                            if (addValueCmdText.Length == 0)
                                addValueCmdText.AppendFormat("@{0}", fieldName);
                            else
                                addValueCmdText.AppendFormat(", @{0}", fieldName);

                            // Only fields not flagged primaryKey="true" go into the SET list, so
                            // keys are never overwritten.
                            if (string.IsNullOrEmpty(sPrimaryKey) || sPrimaryKey != "true")
                            {
                                if (addUpdateSetCmdText.Length == 0)
                                    addUpdateSetCmdText.AppendFormat("{0} = @{0}", fieldName);
                                else
                                    addUpdateSetCmdText.AppendFormat(", {0} = @{0}", fieldName);
                            }

                            // A single identity="true" field is enough to wrap the insert in
                            // IDENTITY_INSERT, which lets explicit key values be inserted.
                            if (nodeField.Attributes["identity"] != null)
                                if (nodeField.Attributes["identity"].Value == "true")
                                    setIdentityInsert = " SET IDENTITY_INSERT " + tableName;

                            // Key fields feed both the existence check and the UPDATE's WHERE
                            // clause, joined with AND.
                            if (!string.IsNullOrEmpty(sPrimaryKey) && sPrimaryKey == "true")
                            {
                                selectCmdText.AppendFormat("{0} ", fieldName);
                                if (updateWhereCmdText.Length == 0)
                                    updateWhereCmdText.AppendFormat("{0} = @{0} ", fieldName);
                                else
                                    updateWhereCmdText.AppendFormat("AND {0} = @{0} ", fieldName);
                            }

                            SqlParameter prm = new SqlParameter("@" + fieldName,
                                                    GetType(nodeField.Attributes["type"].Value),
                                                    Convert.ToInt32(fieldLength), fieldName);
                            cmdSql.Parameters.Add(prm);
                        }
                    }
                }
                if (nodeParams.Name.ToLower() == "params")
                {
                    // The select runs on a new connection built from the transaction's connection
                    // string, so it reads outside Transaction; Fill opens and closes that
                    // connection itself.
                    SqlAdapter.SelectCommand = new SqlCommand(cmdText, new SqlConnection(_transaction.Connection.ConnectionString));
                    int i = 0;
                    foreach (XmlNode nodeParam in nodeParams.ChildNodes)
                    {
                        SqlAdapter.SelectCommand.Parameters.Add("@" + nodeParam.Attributes["name"].Value,
                            GetType(nodeParam.Attributes["type"].Value),
                            Convert.ToInt32(nodeParam.Attributes["length"].Value), nodeParam.Attributes["name"].Value);
                        try
                        {
                            // Parameters are added in node order, so index i always addresses the
                            // one just added; a name missing from presetParam assigns null.
                            SqlAdapter.SelectCommand.Parameters[i++].Value = presetParam[nodeParam.Attributes["name"].Value];
                        }
                        catch (Exception ex)
                        {
                            log.Error("Exception: " + ex.Message, ex);

                            throw;
                        }
                    }
                }
                insertCmdText.AppendFormat("({0}) VALUES ({1})", addInsertCmdText.ToString(), addValueCmdText.ToString());
                updateSetCmdText.AppendFormat("{0} ", addUpdateSetCmdText.ToString());
                // Without key fields there is no WHERE, and the update and select texts go unused,
                // as shown below.
                if (updateWhereCmdText.Length > 0)
                    updateSetCmdText.AppendFormat("WHERE {0}", updateWhereCmdText.ToString());

                selectCmdText.AppendFormat("FROM {0} ", tableName);
                if (updateWhereCmdText.Length > 0)
                    selectCmdText.AppendFormat("WHERE {0} ", updateWhereCmdText.ToString());

                // The insert text is wrapped in IDENTITY_INSERT ON and OFF. For example,
                // "INSERT INTO T (...) VALUES (...)" becomes "BEGIN SET IDENTITY_INSERT T ON;
                // INSERT INTO T ...; SET IDENTITY_INSERT T OFF; END".
                if (setIdentityInsert.Length > 0)
                    insertCmdText = new StringBuilder(string.Format("BEGIN {0} ON; {1}; {0} OFF; END ", setIdentityInsert,
                        insertCmdText.ToString()));

                // With key id (identity) and field nume this yields "IF EXISTS(SELECT id FROM T
                // WHERE id = @id ) UPDATE T SET nume = @nume WHERE id = @id ; ELSE BEGIN SET
                // IDENTITY_INSERT T ON; INSERT INTO T (id, nume ) VALUES (@id, @nume); SET
                // IDENTITY_INSERT T OFF; END ". A table with no key gets the plain insert.
                if (updateWhereCmdText.Length > 0)
                    paramSQLStatement.AppendFormat("IF EXISTS({0}) {1}; ELSE {2}", selectCmdText.ToString(),
                        updateSetCmdText.ToString(), insertCmdText.ToString());
                else
                    paramSQLStatement.Append(insertCmdText.ToString());

                cmdSql.CommandText = paramSQLStatement.ToString();
                // One command serves both Added and Modified rows, since the SQL text itself
                // chooses between update and insert.
                SqlAdapter.InsertCommand = cmdSql;
                SqlAdapter.UpdateCommand = cmdSql;

                try
                {
                    // Fill runs only the select; the insert and update commands take effect when
                    // SqlAdapter.Update is called on it later.
                    SqlAdapter.Fill(dataSet, tableName);
                }
                catch (SqlException ex)
                {
                    log.Error("Method: FillGenericTable() Sql Exception: " + ex.Message, ex);                    
                    throw;
                }
                catch (Exception ex)
                {
                    log.Fatal("Method: FillGenericTable() Unhandled exception: " + ex.Message, ex);
                    throw;
                }
            }
        }

        /// <summary>
        /// Applies the same checks as the overload above, but prepares only a select. It fills
        /// dataSet from cmdText with the params node's values. The primary-key select text is
        /// stored in cmdSql's CommandText.
        /// </summary>
        private void FillGenericTable(string tableName, string cmdText, Hashtable presetParam,
            XmlNode nodeTable, DataSet dataSet)
        {
            log.DebugFormat("FillGenericTable for table: {0}", tableName);

            StringBuilder selectCmdText = new StringBuilder();
            SqlDataAdapter SqlAdapter = new SqlDataAdapter();
            StringBuilder updateWhereCmdText = new StringBuilder();

            if (tableName.Length != 0 && cmdText.Length != 0 && nodeTable.ChildNodes.Count >= 2)
            {
                SqlAdapter.TableMappings.Add("Table", tableName);
                SqlCommand cmdSql = new SqlCommand();

                cmdSql.Connection = _transaction.Connection;

                selectCmdText.Append("SELECT ");

                XmlNode nodeFields = nodeTable.ChildNodes[0];
                XmlNode nodeParams = nodeTable.ChildNodes[1];

                if (nodeFields.Name.ToLower() == "fields")
                {
                    foreach (XmlNode nodeField in nodeFields.ChildNodes)
                    {
                        string fieldName = string.Empty;
                        string fieldLength = string.Empty;
                        string sPrimaryKey = string.Empty;
                        if (nodeField.Attributes["name"] != null)
                            fieldName = nodeField.Attributes["name"].Value;
                        if (nodeField.Attributes["length"] != null)
                            fieldLength = nodeField.Attributes["length"].Value;
                        if (nodeField.Attributes["primaryKey"] != null)
                            sPrimaryKey = nodeField.Attributes["primaryKey"].Value;
                        if (nodeField.Attributes[LINK_TO] != null)
                            fieldName = nodeField.Attributes["name"].Value;

                        if (string.IsNullOrEmpty(fieldName) || string.IsNullOrEmpty(fieldLength))
                        {
                            cmdSql.Dispose();
                            return;
                        }
                        else
                        {
                            if (!string.IsNullOrEmpty(sPrimaryKey) && sPrimaryKey == "true")
                            {
                                selectCmdText.AppendFormat("{0} ", fieldName);
                                if (updateWhereCmdText.Length == 0)
                                    updateWhereCmdText.AppendFormat("{0} = @{0} ", fieldName);
                                else
                                    updateWhereCmdText.AppendFormat("AND {0} = @{0} ", fieldName);
                            }
                        }
                    }
                }
                if (nodeParams.Name.ToLower() == "params")
                {
                    SqlAdapter.SelectCommand = new SqlCommand(cmdText, new SqlConnection(_transaction.Connection.ConnectionString));
                    int i = 0;
                    foreach (XmlNode nodeParam in nodeParams.ChildNodes)
                    {
                        SqlAdapter.SelectCommand.Parameters.Add("@" + nodeParam.Attributes["name"].Value,
                            GetType(nodeParam.Attributes["type"].Value),
                            Convert.ToInt32(nodeParam.Attributes["length"].Value), nodeParam.Attributes["name"].Value);
                        try
                        {
                            SqlAdapter.SelectCommand.Parameters[i++].Value = presetParam[nodeParam.Attributes["name"].Value];
                        }
                        catch (Exception ex)
                        {
                            log.Error("Exception: " + ex.Message, ex);

                            throw;
                        }
                    }
                }
                selectCmdText.AppendFormat("FROM {0} ", tableName);
                if (updateWhereCmdText.Length > 0)
                    selectCmdText.AppendFormat("WHERE {0} ", updateWhereCmdText.ToString());

                cmdSql.CommandText = selectCmdText.ToString();
                try
                {
                    SqlAdapter.Fill(dataSet, tableName);
                }
                catch (SqlException ex)
                {
                    log.Error("Method: FillGenericTable() Sql Exception: " + ex.Message, ex);

                    throw;
                }
                catch (Exception ex)
                {
                    log.Fatal("Method: FillGenericTable() Unhandled exception: " + ex.Message, ex);

                    throw;
                }
            }
        }

		/// <summary>
		/// Method to prepare data from a Case for transfer
		/// </summary>
		/// <returns></returns>
		public DataSet SelectCourtData()
		{
            // Each call starts from an empty DataSet, so tables from a previous call are never
            // carried over.
            _preparedDataSet = new DataSet();
			_documentXml.Load(Stream);
            _documentElement = _documentXml.DocumentElement;

            if (_documentElement.Name != "Configurare")
                throw new XmlException("xml file is not valid");

            foreach(XmlNode childNode in _documentElement.ChildNodes)
            {
                // A node is read only when its first attribute is named sql (any case), so
                // attribute order in the configuration matters.
                if(childNode.Attributes.Count > 0 )
                    if (childNode.Attributes[0].Name.ToLower() == "sql")
                    {
                        // For address nodes the SQL may come back empty, and then the private
                        // overload skips the node.
                        string sqlStatement = GetSpecificSql(childNode, _dossierParts);
                        // A node with part="Partes" is loaded only when DossierParts has a
                        // "Partes" entry whose value converts to true; nodes without part are
                        // always loaded.
                        if (childNode.Attributes["part"] != null)
                        {
                            foreach (DictionaryEntry de in _dossierParts)
                            {
                                if (childNode.Attributes["part"].Value == de.Key.ToString() && Convert.ToBoolean(de.Value))
                                {
                                    SelectCourtData(childNode.Name, sqlStatement, _presetParam, childNode, _preparedDataSet);
                                    break;
                                }
                            }
                        }
                        else
                            SelectCourtData(childNode.Name, sqlStatement, _presetParam, childNode, _preparedDataSet);
                    }
            }
			return _preparedDataSet;
		}
		
		/// <summary>
		/// Fills _preparedDataSet, the same object the public caller passes as dataSet, through a
		/// select on Connection rather than Transaction. It does nothing when the SQL is empty or
		/// the node has fewer than two children.
		/// </summary>
		private void SelectCourtData(string tableName, string cmdText, Hashtable presetParam, 
			XmlNode nodeTable, DataSet dataSet)
		{
			if(tableName.Length != 0 && cmdText.Length != 0 && nodeTable.ChildNodes.Count >= 2)
			{
				SqlDataAdapter adapter = new SqlDataAdapter();
				adapter.TableMappings.Add("Table", tableName);

                XmlNode nodeParams = nodeTable.ChildNodes[1];
				// The select command is created only when the second child is named params (any
				// case).
				if(nodeParams.Name.ToLower() == "params")			
				{
					adapter.SelectCommand = new SqlCommand(cmdText, this.Connection);
					int i = 0;
					foreach(XmlNode paramNode in nodeParams.ChildNodes)
					{
						adapter.SelectCommand.Parameters.Add("@" + paramNode.Attributes["name"].Value,
							GetType(paramNode.Attributes["type"].Value),
							Convert.ToInt32(paramNode.Attributes["length"].Value),
							paramNode.Attributes["name"].Value);
						try
						{
							// Parameters are bound by name from presetParam in node order; a name
							// not in the table gets null.
							adapter.SelectCommand.Parameters[i++].Value = presetParam[paramNode.Attributes["name"].Value];
						}
						catch(Exception)
						{
                            throw;
						}
					}
				}
				try
				{
                    // Fill opens Connection if it is closed and restores its state afterwards,
                    // adding rows under the node's name.
                    adapter.Fill(_preparedDataSet, tableName);
				}
				catch(Exception)
				{
                    throw;
 				}
			}
		}

		/// <summary>
		/// Address nodes pick their SQL from the dossier flags, and every other node uses its sql
		/// attribute. Convert.ToBoolean turns a missing key (null) into false.
		/// </summary>
		private string GetSpecificSql(XmlNode nodeTable, Hashtable dosarParts)
		{
			string sqlCmd = string.Empty;

			if (nodeTable.Name == "Adresa" || nodeTable.Name == "Adresa_Detalii")
			{
				// Both Partes and Participants true uses sql, only Partes uses sqlParte, only
				// Participants uses sqlParticipant, and neither returns an empty string so the
				// node is skipped.
				if(Convert.ToBoolean(dosarParts["Partes"]) && Convert.ToBoolean(dosarParts["Participants"]))
					sqlCmd = nodeTable.Attributes["sql"].Value;
				else
					if(Convert.ToBoolean(dosarParts["Partes"]))
					sqlCmd = nodeTable.Attributes["sqlParte"].Value;
				else
					if(Convert.ToBoolean(dosarParts["Participants"]))
					sqlCmd = nodeTable.Attributes["sqlParticipant"].Value;
				else
					return string.Empty;
			}
			else
				sqlCmd = nodeTable.Attributes["sql"].Value;
			return sqlCmd;
		}

        /// <summary>
        /// Runs after each row's command. For a successful insert while identities are being
        /// tracked, it maps the row's original key to the value from GetIdentity. The INSERT
        /// returns nothing to refresh the row, so e.Row still holds that original key.
        /// </summary>
        private void dapt_RowUpdated(object sender, SqlRowUpdatedEventArgs e)
        {
            if (e.Status == UpdateStatus.Continue && e.StatementType == StatementType.Insert
                && _isIdentity == true)
            {
                string key = e.Row[_fieldIdentityName].ToString();
                if (_originalKeyNewKey.ContainsKey(key))
                {
                    _originalKeyNewKey[key] = GetIdentity(e.Command.Transaction).ToString();
                }
            }
        }   
	}
}
