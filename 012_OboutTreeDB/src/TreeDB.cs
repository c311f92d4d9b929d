/*
 * Stores the edits a tree control makes in a single database table, with one row per node holding
 * its id, parent id, HTML, icon, level, expanded flag and optional sibling position. The caller
 * sets the provider, connection string, table name and column mappings through Fields, fills in
 * the values for one operation, picks an EventType and calls ExecuteEvent. ExecuteEvent opens the
 * shared Connection, runs one handler and closes the connection again, even when the handler
 * throws. Each handler first calls Init to copy the current column names and types into private
 * fields. It then builds SQL text by concatenation: text and unicode values are quoted with
 * doubled apostrophes, unicode values also get an N prefix, and all other values must pass
 * CheckNumeric. TestConnection uses the same settings to report whether the connection, the table
 * and the configured columns match.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.Data.Common;
using System.Globalization;

namespace Obout.Tree_DB
{
    /// <summary>
    /// Instance state persists between calls: Fields values and Ignore flags stay as they were
    /// left, so a reused instance carries the previous event's values unless the caller overwrites
    /// them.
    /// </summary>
    public class TreeDB
    {
        #region Constructors
        /// <summary>
        /// Chains to the parameterless constructor first, so the default table name, default column
        /// names and "text" types are in place before the provider and connection string are
        /// replaced.
        /// </summary>
        public TreeDB(string ProviderName, string ConnectionString)
            : this()
        {
            this.ProviderName = ProviderName;

            this.ConnectionString = ConnectionString;
        }

        /// <summary>
        /// ConnectionString stays null until it is set; ExecuteEvent and TestConnection copy it
        /// into the new connection when they run.
        /// </summary>
        public TreeDB(string ProviderName)
            : this()
        {
            this.ProviderName = ProviderName;
        }
        #endregion

        #region Enums

        /// <summary>
        /// Keys for the seven fixed column mappings. The FieldCollection constructor adds one
        /// CField under each key, so indexing Fields with any of these values returns an entry.
        /// </summary>
        public enum StandardFields
        {
            ID,
            ParentID,
            HTMLValue,
            Icon,
            Level,
            Expanded,
            NodePosition
        }

        /// <summary>
        /// Selects the handler that ExecuteEvent dispatches to. Add is the first member, so an
        /// unset EventType property means Add.
        /// </summary>
        public enum EventTypes
        {
            Add,
            Remove,
            Edit,
            UpdateLevel,
            MoveNode
        }
        #endregion

        #region Response properties
        string _ConnectionString;
        string _ProviderName;
        string _TableName;
        /// <summary>
        /// One connection is shared by every command of an event. Only ExecuteEvent and
        /// TestConnection create, open and close it; the private handlers expect it to be open
        /// already.
        /// </summary>
        DbConnection Connection;
        EventTypes _EventType;
        /// <summary>
        /// When true, the handlers keep the NodePosition column numbering siblings from 0 upward.
        /// When false, AddNode and UpdateLevel skip position work and MoveNode does nothing.
        /// </summary>
        bool _KeepNodePosition;

        /// <summary>
        /// Column names copied from Fields by Init. They are only current after Init has run, which
        /// every handler and TestConnection does first, so changes to Fields apply from the next
        /// call.
        /// </summary>
        private string NodeIdField;
        private string NodeParentField;
        private string NodeHtmlField;
        private string NodeIconField;
        private string NodeLevelIndexField;
        private string NodeExpandedField;
        private string NodePositionField;

        /// <summary>
        /// Type strings that drive quoting: "text" and "unicode" become quoted literals, and any
        /// other value is written unquoted after CheckNumeric. TestConnection accepts only
        /// "numeric" as a non-string type.
        /// </summary>
        private string NodeIdFieldType;
        private string NodeParentFieldType;
        private string NodeHtmlFieldType;
        private string NodeIconFieldType;
        private string NodeLevelIndexFieldType;
        private string NodeExpandedFieldType;
        private string NodePositionFieldType;

        /// <summary>
        /// Holds TestConnection's result, built up one line at a time and returned to the caller.
        /// </summary>
        private string sConnectionErrorMessage;

        /// <summary>
        /// Replaced as a whole if the Fields setter is used; Init reads from whichever collection
        /// is current.
        /// </summary>
        FieldCollection _Fields = new FieldCollection();
        #endregion

        #region Public methods
        /// <summary>
        /// Defaults: table "tree", the OleDb provider, every standard column typed "text", and
        /// position tracking off.
        /// </summary>
        public TreeDB()
        {
            TableName = "tree";
            ProviderName = "System.Data.OleDb";

            // The database column names assumed for the standard fields; callers rename them
            // through SetProperties before an event runs.
            Fields[StandardFields.ID].SetProperties("NodeID", "text");
            Fields[StandardFields.ParentID].SetProperties("ParentID", "text");
            Fields[StandardFields.HTMLValue].SetProperties("NodeHTML", "text");
            Fields[StandardFields.Icon].SetProperties("NodeIcon", "text");
            Fields[StandardFields.Level].SetProperties("NodeLevel", "text");
            Fields[StandardFields.Expanded].SetProperties("Expanded", "text");
            Fields[StandardFields.NodePosition].SetProperties("NodePosition", "text");

            KeepNodePosition = false;
        }

        /// <summary>
        /// Snapshots names and types for all seven standard fields. Extra columns are not copied
        /// here; AddNode and EditNode read them straight from Fields.AdditionalData.
        /// </summary>
        private void Init()
        {
            NodeIdField = Fields[StandardFields.ID].DbFieldName;
            NodeParentField = Fields[StandardFields.ParentID].DbFieldName;
            NodeHtmlField = Fields[StandardFields.HTMLValue].DbFieldName;
            NodeIconField = Fields[StandardFields.Icon].DbFieldName;
            NodeLevelIndexField = Fields[StandardFields.Level].DbFieldName;
            NodeExpandedField = Fields[StandardFields.Expanded].DbFieldName;
            NodePositionField = Fields[StandardFields.NodePosition].DbFieldName;

            NodeIdFieldType = Fields[StandardFields.ID].DbFieldType;
            NodeParentFieldType = Fields[StandardFields.ParentID].DbFieldType;
            NodeHtmlFieldType = Fields[StandardFields.HTMLValue].DbFieldType;
            NodeIconFieldType = Fields[StandardFields.Icon].DbFieldType;
            NodeLevelIndexFieldType = Fields[StandardFields.Level].DbFieldType;
            NodeExpandedFieldType = Fields[StandardFields.Expanded].DbFieldType;
            NodePositionFieldType = Fields[StandardFields.NodePosition].DbFieldType;
        }

        /// <summary>
        /// Resolves the provider's invariant name through DbProviderFactories. Only a DbException
        /// is turned into the generic message; other exception types thrown by the lookup pass
        /// through unchanged.
        /// </summary>
        private DbProviderFactory GetDbFactory()
        {
            try
            {
                string DbProived = this.ProviderName; ;
                DbProviderFactory dbFactory = DbProviderFactories.GetFactory(DbProived);

                return dbFactory;
            }
            catch (DbException)
            {
                throw new Exception("An exception has occured while creating the"
                    + "database provider factory. Please check the ProviderName");
            }
        }

        #region Private methods

        /// <summary>
        /// Clears Ignore on six standard fields after a handler finishes. The NodePosition entry is
        /// not touched because position columns are governed by KeepNodePosition, not by that flag.
        /// </summary>
        private void ResetIgnoreFields()
        {
            Fields[StandardFields.ParentID].Ignore = false;
            Fields[StandardFields.ID].Ignore = false;
            Fields[StandardFields.HTMLValue].Ignore = false;
            Fields[StandardFields.Icon].Ignore = false;
            Fields[StandardFields.Level].Ignore = false;
            Fields[StandardFields.Expanded].Ignore = false;
        }

        /// <summary>
        /// Turns a client id that starts with "root_" into the id stored in the row whose parent
        /// column IS NULL. Example: "root_1" with a row (NodeID "5", ParentID NULL) gives "5". The
        /// prefix must be at index 0, so "x_root_1" is returned unchanged.
        /// </summary>
        private string GetRootID(string text)
        {
            string _text;

            if (text.IndexOf("root_") == 0)//node has parent style
            {
                string query = "SELECT " + NodeIdField
                    + " FROM " + TableName
                    + " WHERE " + NodeParentField + " IS NULL";

                DbProviderFactory dbFactory = GetDbFactory();

                DbCommand command = dbFactory.CreateCommand();
                command.CommandText = query;
                command.Connection = this.Connection;

                DbDataReader reader = command.ExecuteReader();

                // Only the first row is used if several rows have a NULL parent. When there is no
                // such row, or its id is empty, the original "root_" string is kept.
                if (reader.Read())
                {
                    _text = reader.GetValue(0).ToString() == String.Empty ? text : reader.GetValue(0).ToString();
                }
                else
                {
                    _text = text;
                }
                reader.Close();

            }
            else
            {
                _text = text;
            }

            return _text;
        }

        /// <summary>
        /// Validates but does not convert: the original string is returned and pasted into SQL as
        /// is, so surrounding spaces survive. It accepts a sign, a decimal point and spaces under
        /// the invariant culture. "-12.5" passes, while "1,000", "1e3", "" and null throw
        /// FormatException.
        /// </summary>
        private static string CheckNumeric(string value)
        {
            decimal number;
            if (value == null || !Decimal.TryParse(value, NumberStyles.AllowLeadingWhite | NumberStyles.AllowTrailingWhite
                | NumberStyles.AllowLeadingSign | NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, out number))
            {
                throw new FormatException("The value \"" + value + "\" is not a valid number.");
            }
            return value;
        }
        #endregion

        #region Database events

        /// <summary>
        /// Inserts a child with INSERT ... SELECT ... FROM the table WHERE id = parent id. The new
        /// level is computed in SQL from the parent row, so nothing is inserted if no row has that
        /// parent id. Returns the MAX id when the ID column is ignored and 1 otherwise.
        /// </summary>
        private int AddNode()
        {
            DbProviderFactory dbFactory = GetDbFactory();

            Init();
            // Fixed slots: 0 parent, 1 id, 2 HTML, 3 icon, 4 expanded. The level is not taken from
            // Fields; it comes from the parent row in the INSERT.
            string[] text = new string[5] {
                Fields[StandardFields.ParentID].Value, 
                Fields[StandardFields.ID].Value, 
                Fields[StandardFields.HTMLValue].Value, 
                Fields[StandardFields.Icon].Value, 
                Fields[StandardFields.Expanded].Value };

            // The parent may arrive as a "root_" placeholder, which is swapped for the real top
            // node id before any query uses it.
            text[0] = GetRootID(text[0]);

            // A true flag drops that column from both the column list and the SELECT list, so the
            // database supplies its default or generated value instead.
            bool ParentFieldIgnore = Fields[StandardFields.ParentID].Ignore;
            bool IDFieldIgnore = Fields[StandardFields.ID].Ignore;
            bool HTMLFieldIgnore = Fields[StandardFields.HTMLValue].Ignore;
            bool IconFieldIgnore = Fields[StandardFields.Icon].Ignore;
            bool LevelFieldIgnore = Fields[StandardFields.Level].Ignore;
            bool ExpandedFieldIgnore = Fields[StandardFields.Expanded].Ignore;

            StringCollection FieldNames = null;
            StringCollection FieldTypes = null;
            StringCollection FieldValues = null;

            // Extra columns are copied into three parallel collections in the order they were
            // added. Index i always refers to the same column, which keeps the column list and the
            // value list aligned.
            if (Fields.UseAdditionalData)
            {
                CField[] CItems = (CField[])Fields.AdditionalData.ToArray(typeof(CField));
                FieldNames = new StringCollection();
                FieldTypes = new StringCollection();
                FieldValues = new StringCollection();
                for (int i = 0; i < CItems.Length; i++)
                {
                    FieldNames.Add(CItems[i].DbFieldName);
                    FieldTypes.Add(CItems[i].DbFieldType);
                    FieldValues.Add(CItems[i].Value);
                }

            }
            // Starts at -1 so the increment below gives 0 for a parent with no children. If the
            // largest sibling position is 3, the new node gets 4. Without KeepNodePosition the
            // value is 0 and unused.
            int cPosition = -1;
            if (KeepNodePosition)
            {
                string query = "SELECT Max( " + NodePositionField
                    + " ) AS NODEPOSITION FROM " + TableName
                    + " WHERE " + NodeParentField + "=" +
                    (NodeParentFieldType == "text" || NodeParentFieldType == "unicode" ? (NodeParentFieldType == "unicode" ? "N" : "") + "'" + text[0].Replace("'", "''") + "'" : CheckNumeric(text[0]));
                DbCommand command = dbFactory.CreateCommand();
                command.CommandText = query;
                command.Connection = this.Connection;

                DbDataReader reader = command.ExecuteReader();
                // MAX over zero rows returns NULL, whose ToString is empty, so the position stays
                // -1 in that case.
                if (reader.Read() && reader.GetValue(0).ToString() != String.Empty)
                {
                    cPosition = reader.GetInt32(0);
                }
                reader.Close();
            }
            cPosition++;

            // Each included column is followed by ", "; the final separator is cut off below so
            // the list stays valid whichever columns are skipped.
            string query2 = "INSERT INTO " + TableName + "("
                + (ParentFieldIgnore ? "" : NodeParentField + ", ")
                + (IDFieldIgnore ? "" : NodeIdField + ", ")
                + (HTMLFieldIgnore ? "" : NodeHtmlField + ", ")
                + (IconFieldIgnore ? "" : NodeIconField + ", ")
                + (LevelFieldIgnore ? "" : NodeLevelIndexField + ", ")
                + (ExpandedFieldIgnore ? "" : NodeExpandedField + ", ")
                + (KeepNodePosition ? NodePositionField + ", " : "");
            if (Fields.UseAdditionalData && FieldNames != null)
            {
                foreach (string fname in FieldNames)
                {
                    query2 = query2 + fname + ", ";
                }
            }
            if (query2.EndsWith(", "))
            {
                query2 = query2.Substring(0, query2.Length - 2);
            }
            // Values follow the same order as the column list. The level is written as the parent
            // row's own level column plus one, not as a literal. Example: if parent 7 has level 2,
            // the new row gets 3.
            query2 = query2 + ") SELECT "
                + (ParentFieldIgnore ? "" : (NodeParentFieldType == "text" || NodeParentFieldType == "unicode" ? (NodeParentFieldType == "unicode" ? "N" : "") + "'" + text[0].Replace("'", "''") + "'" : CheckNumeric(text[0])) + ", ")
                + (IDFieldIgnore ? "" : (NodeIdFieldType == "text" || NodeIdFieldType == "unicode" ? (NodeIdFieldType == "unicode" ? "N" : "") + "'" + text[1].Replace("'", "''") + "'" : CheckNumeric(text[1])) + ", ")
                + (HTMLFieldIgnore ? "" : (NodeHtmlFieldType == "text" || NodeHtmlFieldType == "unicode" ? (NodeHtmlFieldType == "unicode" ? "N" : "") + "'" + text[2].Replace("'", "''") + "'" : CheckNumeric(text[2])) + ", ")
                + (IconFieldIgnore ? "" : (NodeIconFieldType == "text" || NodeIconFieldType == "unicode" ? (NodeIconFieldType == "unicode" ? "N" : "") + "'" + text[3].Replace("'", "''") + "'" : CheckNumeric(text[3])) + ", ")
                + (LevelFieldIgnore ? "" : NodeLevelIndexField + " + 1, ")
                + (ExpandedFieldIgnore ? "" : (NodeExpandedFieldType == "text" || NodeExpandedFieldType == "unicode" ? (NodeExpandedFieldType == "unicode" ? "N" : "") + "'" + text[4].Replace("'", "''") + "'" : CheckNumeric(text[4])) + ", ")
                + (KeepNodePosition ? cPosition + ", " : "");
            if (Fields.UseAdditionalData && FieldValues != null)
            {
                for (int iFV = 0; iFV < FieldValues.Count; iFV++)
                {
                    query2 = query2 + (FieldTypes[iFV] == "text" || FieldTypes[iFV] == "unicode" ? (FieldTypes[iFV] == "unicode" ? "N" : "") + "'" + FieldValues[iFV].Replace("'", "''") + "'" : CheckNumeric(FieldValues[iFV])) + ", ";
                }
            }
            if (query2.EndsWith(", "))
            {
                query2 = query2.Substring(0, query2.Length - 2);
            }
            // The parent id is compared with the ID column, so it is quoted using the ID column's
            // type rather than the ParentID type. The SELECT yields one inserted row per matching
            // parent row.
            query2 = query2 + " FROM " + TableName
                + " WHERE " + NodeIdField + " = " + (NodeIdFieldType == "text" || NodeIdFieldType == "unicode" ? (NodeIdFieldType == "unicode" ? "N" : "") + "'" + text[0].Replace("'", "''") + "'" : CheckNumeric(text[0]));

            //execute the query
            DbCommand sqlCommand = dbFactory.CreateCommand();
            sqlCommand.Connection = this.Connection;
            sqlCommand.CommandText = query2;
            sqlCommand.ExecuteNonQuery();

            // With the ID column left out, the new id is read back as the table's MAX id, which
            // assumes ids grow with each insert. This path returns without calling
            // ResetIgnoreFields, so the flags stay set on this instance.
            if (IDFieldIgnore)
            {
                int ret_Id = -1;
                query2 = "SELECT Max( " + NodeIdField + " ) AS NewID FROM " + TableName;

                sqlCommand = dbFactory.CreateCommand();
                sqlCommand.CommandText = query2;
                sqlCommand.Connection = this.Connection;

                DbDataReader reader = sqlCommand.ExecuteReader();
                if (reader.Read() && reader.GetValue(0).ToString() != String.Empty)
                {
                    ret_Id = reader.GetInt32(0);
                }
                reader.Close();

                return ret_Id;
            }
            else
            {
                ResetIgnoreFields();
                return 1;
            }
        }

        /// <summary>
        /// Updates the HTML column and every extra column of the row whose id matches. Returns 1
        /// even when no row matched.
        /// </summary>
        private int EditNode()
        {
            DbProviderFactory dbFactory = GetDbFactory();
            Init();
            string[] text = new string[2] {
                Fields[StandardFields.ID].Value, 
                Fields[StandardFields.HTMLValue].Value
            };

            // Allows the top node to be edited through its "root_" client id.
            text[0] = GetRootID(text[0]);

            StringCollection FieldNames = null;
            StringCollection FieldTypes = null;
            StringCollection FieldValues = null;
            if (Fields.UseAdditionalData)
            {
                CField[] CItems = (CField[])Fields.AdditionalData.ToArray(typeof(CField));
                FieldNames = new StringCollection();
                FieldTypes = new StringCollection();
                FieldValues = new StringCollection();
                for (int i = 0; i < CItems.Length; i++)
                {
                    FieldNames.Add(CItems[i].DbFieldName);
                    FieldTypes.Add(CItems[i].DbFieldType);
                    FieldValues.Add(CItems[i].Value);
                }
            }

            // When HTML is ignored, the whole update is skipped, including the extra columns
            // already collected, and the Ignore flags are left as they are.
            bool HTMLFieldIgnore = Fields[StandardFields.HTMLValue].Ignore;
            if (HTMLFieldIgnore)
            {
                return 1;
            }

            string query = "UPDATE " + TableName
                    + " SET " + NodeHtmlField + " = "
                    + (NodeHtmlFieldType == "text" || NodeHtmlFieldType == "unicode" ? (NodeHtmlFieldType == "unicode" ? "N" : "") + "'" + text[1].Replace("'", "''") + "'" : CheckNumeric(text[1])) + ", ";
            if (Fields.UseAdditionalData && FieldNames != null)
            {
                for (int iFN = 0; iFN < FieldNames.Count; iFN++)
                {
                    query = query + FieldNames[iFN] + " = " + (FieldTypes[iFN] == "text" || FieldTypes[iFN] == "unicode" ? (FieldTypes[iFN] == "unicode" ? "N" : "") + "'" + FieldValues[iFN].Replace("'", "''") + "'" : CheckNumeric(FieldValues[iFN])) + ", ";
                }
            }
            if (query.EndsWith(", "))
            {
                query = query.Substring(0, query.Length - 2);
            }
            // The WHERE clause limits the update to one id, so all other rows keep their values.
            query = query
                    + " WHERE " + NodeIdField + " = " + (NodeIdFieldType == "text" || NodeIdFieldType == "unicode" ? (NodeIdFieldType == "unicode" ? "N" : "") + "'" + text[0].Replace("'", "''") + "'" : CheckNumeric(text[0])) + "";

            DbCommand command = dbFactory.CreateCommand();
            command.Connection = this.Connection;
            command.CommandText = query;
            command.ExecuteNonQuery();
            ResetIgnoreFields();

            return 1;
        }


        /// <summary>
        /// Deletes the node and the rows whose parent is that node. Rows further down the tree are
        /// not visited here. Unlike the other handlers, the id is used as given and is not passed
        /// through GetRootID.
        /// </summary>
        private int RemoveNode()
        {
            DbProviderFactory dbFactory = GetDbFactory();
            Init();
            string NodeId = Fields[StandardFields.ID].Value;
            string deleteKeys = "";
            string query = "";
            DbCommand command;
            // With positions kept, the node's parent and position are read first so the gap it
            // leaves can be closed. Example: siblings at 0,1,2,3 lose position 1, so 2 and 3
            // become 1 and 2. If the node is not found, 0 is returned before anything is deleted.
            if (KeepNodePosition)
            {
                query = "SELECT " + NodeIdField
                    + ", " + NodeParentField
                    + ", " + NodePositionField
                    + " FROM " + TableName
                    + " WHERE " + NodeIdField
                    + " = " + (NodeIdFieldType == "text" || NodeIdFieldType == "unicode" ? (NodeIdFieldType == "unicode" ? "N" : "") + "'" + NodeId.Replace("'", "''") + "'" : CheckNumeric(NodeId));

                command = dbFactory.CreateCommand();
                command.CommandText = query;
                command.Connection = this.Connection;

                DbDataReader reader = command.ExecuteReader();
                string parentID;
                string positionID;
                if (reader.Read())
                {
                    parentID = reader.GetValue(1).ToString();
                    positionID = reader.GetValue(2).ToString();
                }
                else
                {
                    return 0;
                }
                reader.Close();

                // parentID and positionID come straight from the reader as strings; for a non-text
                // parent column parentID is inserted unquoted and is not passed through
                // CheckNumeric.
                query = "UPDATE " + TableName
                    + " SET " + NodePositionField + " = " + NodePositionField + "-1"
                    + " WHERE " + NodeParentField + " = " + (NodeParentFieldType == "text" || NodeParentFieldType == "unicode" ? (NodeParentFieldType == "unicode" ? "N" : "") + "'" + parentID.Replace("'", "''") + "'" : parentID)
                    + " AND " + NodePositionField + " > " + positionID;
                command = dbFactory.CreateCommand();
                command.Connection = this.Connection;
                command.CommandText = query;
                command.ExecuteNonQuery();
            }

            //build string for deleting multiple rows at once
            if (NodeIdFieldType == "text" || NodeIdFieldType == "unicode")
            {
                if (NodeIdFieldType == "unicode")
                {
                    deleteKeys += " N";
                }
                deleteKeys = deleteKeys + "'" + NodeId.Replace("'", "''") + "'";
            }
            else
            {
                deleteKeys += CheckNumeric(NodeId);
            }
            //first remove the node that was clicked
            query = "DELETE FROM " + TableName + " WHERE " + NodeIdField + " IN (" + deleteKeys + ")";
            command = dbFactory.CreateCommand();
            command.Connection = this.Connection;
            command.CommandText = query;
            command.ExecuteNonQuery();

            //select the child nodes of the clicked node
            query = "SELECT " + NodeIdField + " FROM " + TableName + " WHERE " + NodeParentField + " IN (" + deleteKeys + ")";
            command = dbFactory.CreateCommand();
            command.CommandText = query;
            command.Connection = this.Connection;
            DbDataReader dr = command.ExecuteReader();
            deleteKeys = "";
            string k;
            // Joins the child ids with commas, quoted like the ID column. Text ids are read with
            // GetString and other ids with GetInt32.
            while (dr.Read())
            {
                if (deleteKeys != "")
                {
                    deleteKeys += ", ";
                }
                if (NodeIdFieldType == "text" || NodeIdFieldType == "unicode")
                {
                    k = dr.GetString(0);
                    if (NodeIdFieldType == "unicode")
                    {
                        deleteKeys += " N";
                    }
                    deleteKeys = deleteKeys + "'" + k.Replace("'", "''") + "'";
                }
                else
                {
                    k = dr.GetInt32(0).ToString();
                    deleteKeys += k;
                }
            }

            dr.Close();
            // Skipped when there are no children, so no empty "IN ()" list is ever sent.
            if (deleteKeys != "")
            {
                //if there are child nodes remove them
                query = "DELETE FROM " + TableName + " WHERE " + NodeIdField + " IN (" + deleteKeys + ")";

                command = dbFactory.CreateCommand();
                command.Connection = this.Connection;
                command.CommandText = query;
                command.ExecuteNonQuery();
            }

            ResetIgnoreFields();
            return 1;
        }


        /// <summary>
        /// Does nothing without KeepNodePosition and returns 1 before Init or ResetIgnoreFields
        /// runs. Otherwise it adjusts two position values: the row whose ID equals the resolved
        /// ParentID field value loses 1, and the node itself gains 1. Example: node at 2 and that
        /// row at 3 become 3 and 2.
        /// </summary>
        private int MoveNode()
        {
            DbProviderFactory dbFactory = GetDbFactory();

            if (!KeepNodePosition)
            {
                return 1;
            }

            Init();
            string query;
            DbCommand command;
            string NewParentId = Fields[StandardFields.ParentID].Value;



            // A "root_" value is resolved the same way as in the other handlers before it is
            // compared with the ID column.
            NewParentId = GetRootID(NewParentId);

            string NodeId = Fields[StandardFields.ID].Value;

            // The decrement needs both ids to be non-empty; the increment below needs only the
            // node id, so it can run on its own.
            if (NewParentId != String.Empty && NodeId != String.Empty)
            {
                query = "UPDATE " + TableName
                    + " SET " + NodePositionField + " = " + NodePositionField + "-1"
                    + " WHERE " + NodeIdField + " = " + (NodeIdFieldType == "text" || NodeIdFieldType == "unicode" ? (NodeIdFieldType == "unicode" ? "N" : "") + "'" + NewParentId.Replace("'", "''") + "'" : CheckNumeric(NewParentId));
                command = dbFactory.CreateCommand();
                command.Connection = this.Connection;
                command.CommandText = query;
                command.ExecuteNonQuery();
            }

            if (NodeId != String.Empty)
            {
                query = "UPDATE " + TableName
                    + " SET " + NodePositionField + " = " + NodePositionField + "+1"
                    + " WHERE " + NodeIdField + " = " + (NodeIdFieldType == "text" || NodeIdFieldType == "unicode" ? (NodeIdFieldType == "unicode" ? "N" : "") + "'" + NodeId.Replace("'", "''") + "'" : CheckNumeric(NodeId));
                command = dbFactory.CreateCommand();
                command.Connection = this.Connection;
                command.CommandText = query;
                command.ExecuteNonQuery();
            }

            ResetIgnoreFields();

            return 1;
        }

        /// <summary>
        /// Re-parents a node. With positions kept, it closes the gap among the old siblings and
        /// places the node after the new parent's last child. It then sets the parent and the level
        /// (new parent's level plus one) and walks down the subtree, setting each generation's
        /// level.
        /// </summary>
        private int UpdateLevel()
        {
            Init();

            DbProviderFactory dbFactory = GetDbFactory();
            string NewParentId = Fields[StandardFields.ParentID].Value;

            NewParentId = GetRootID(NewParentId);

            string NodeId = Fields[StandardFields.ID].Value;

            string query;
            if (KeepNodePosition)
            {
                // The old parent and position are read before the node is moved, because
                // afterwards they are overwritten. If the node is missing, 0 is returned and
                // nothing changes.
                query = "SELECT " + NodeIdField + ", " + NodeParentField
                    + ", " + NodePositionField
                    + " FROM " + TableName
                    + " WHERE " + NodeIdField + " = "
                    + (NodeIdFieldType == "text" || NodeIdFieldType == "unicode" ? (NodeIdFieldType == "unicode" ? "N" : "") + "'" + NodeId.Replace("'", "''") + "'" : CheckNumeric(NodeId));

                DbCommand command = dbFactory.CreateCommand();
                command.CommandText = query;
                command.Connection = this.Connection;

                DbDataReader reader = command.ExecuteReader();
                string parentID;
                string positionID;
                if (reader.Read())
                {
                    parentID = reader.GetValue(1).ToString();
                    positionID = reader.GetValue(2).ToString();
                }
                else
                {
                    return 0;
                }
                reader.Close();

                // Same gap closing as in RemoveNode: old siblings after the node move up one
                // place.
                query = "UPDATE " + TableName
                    + " SET " + NodePositionField + " = " + NodePositionField + "-1"
                    + " WHERE " + NodeParentField + " = " + (NodeParentFieldType == "text" || NodeParentFieldType == "unicode" ? (NodeParentFieldType == "unicode" ? "N" : "") + "'" + parentID.Replace("'", "''") + "'" : parentID)
                    + " AND " + NodePositionField + " > " + positionID;
                command = dbFactory.CreateCommand();
                command.Connection = this.Connection;
                command.CommandText = query;
                command.ExecuteNonQuery();
            }

            // Computed like in AddNode: MAX sibling position under the new parent plus one, or 0
            // when the new parent has no children.
            int cPositionNewParent = -1;
            if (KeepNodePosition)
            {
                query = "SELECT Max( " + NodePositionField
                    + " ) AS POSITION FROM " + TableName
                    + " WHERE " + NodeParentField + " = " + (NodeParentFieldType == "text" || NodeParentFieldType == "unicode" ? (NodeParentFieldType == "unicode" ? "N" : "") + "'" + NewParentId.Replace("'", "''") + "'" : CheckNumeric(NewParentId));

                DbCommand command = dbFactory.CreateCommand();
                command.CommandText = query;
                command.Connection = this.Connection;

                DbDataReader reader = command.ExecuteReader();
                if (reader.Read() && reader.GetValue(0).ToString() != String.Empty)
                {
                    cPositionNewParent = reader.GetInt32(0);
                }
                reader.Close();
            }
            cPositionNewParent++;

            // Reads the new parent's level. A "numeric" level column is read as an integer; any
            // other type is read as a string and parsed, so "2" gives 2 and the node gets 3.
            query = "SELECT " + NodeLevelIndexField
                + " FROM " + TableName
                + " WHERE " + NodeIdField + " = "
                + (NodeIdFieldType == "text" || NodeIdFieldType == "unicode" ? (NodeIdFieldType == "unicode" ? "N" : "") + "'" + NewParentId.Replace("'", "''") + "'" : CheckNumeric(NewParentId));

            DbCommand command2 = dbFactory.CreateCommand();
            command2.CommandText = query;
            command2.Connection = this.Connection;

            DbDataReader dr = command2.ExecuteReader();
            dr.Read();
            int newLevel;
            if (NodeLevelIndexFieldType == "numeric")
            {
                newLevel = dr.GetInt32(0);
            }
            else
            {
                newLevel = Int32.Parse(dr.GetString(0));
            }
            dr.Close();

            newLevel++;

            // Parent, level and, when kept, position are written in one UPDATE. A text or unicode
            // level column receives the number as a quoted string.
            query = "UPDATE " + TableName + " SET " + NodeParentField + " = "
                + (NodeParentFieldType == "text" || NodeParentFieldType == "unicode" ? (NodeParentFieldType == "unicode" ? "N" : "") + "'" + NewParentId.Replace("'", "''") + "'" : CheckNumeric(NewParentId))
                + ", " + NodeLevelIndexField + " = " + (NodeLevelIndexFieldType == "text" || NodeLevelIndexFieldType == "unicode" ? (NodeLevelIndexFieldType == "unicode" ? "N" : "") + "'" + newLevel + "'" : newLevel.ToString())
                + (KeepNodePosition ? ", " + NodePositionField + " = " + cPositionNewParent : "")
                + " WHERE " + NodeIdField + " = " + (NodeIdFieldType == "text" || NodeIdFieldType == "unicode" ? (NodeIdFieldType == "unicode" ? "N" : "") + "'" + NodeId.Replace("'", "''") + "'" : CheckNumeric(NodeId));
            command2 = dbFactory.CreateCommand();
            command2.CommandText = query;
            command2.Connection = this.Connection;
            command2.ExecuteNonQuery();

            // Seeds the breadth-first walk with the moved node's id, quoted to match the ID
            // column's type.
            string idCollection;
            if (NodeIdFieldType == "text" || NodeIdFieldType == "unicode")
            {
                if (NodeIdFieldType == "text")
                {
                    idCollection = "'" + NodeId.Replace("'", "''") + "'";
                }
                else
                {
                    idCollection = "N'" + NodeId.Replace("'", "''") + "'";
                }
            }
            else
            {
                idCollection = CheckNumeric(NodeId);
            }

            // Each pass raises newLevel by one, writes it to every row whose parent is in the
            // current id set, then collects those rows' ids as the next set. Example: node at
            // level 3, so children get 4 and grandchildren 5. The walk stops after a pass that
            // finds no children.
            do
            {
                // newLevel still holds the moved node's level here, so the increment makes it the
                // level of the generation about to be updated.
                newLevel++;

                query = "UPDATE " + TableName + " SET " + NodeLevelIndexField + " = "
                    + (NodeLevelIndexFieldType == "text" || NodeLevelIndexFieldType == "unicode" ? (NodeLevelIndexFieldType == "unicode" ? "N" : "") + "'" + newLevel + "'" : newLevel.ToString())
                    + " WHERE " + NodeParentField + " IN (" + idCollection + ")";
                command2 = dbFactory.CreateCommand();
                command2.CommandText = query;
                command2.Connection = this.Connection;
                command2.ExecuteNonQuery();

                query = "SELECT " + NodeIdField
                    + " FROM " + TableName
                    + " WHERE " + NodeParentField + " IN (" + idCollection + ")";
                command2 = dbFactory.CreateCommand();
                command2.CommandText = query;
                command2.Connection = this.Connection;
                dr = command2.ExecuteReader();
                idCollection = "";
                string k;
                while (dr.Read())
                {
                    if (idCollection != "")
                    {
                        idCollection += ", ";
                    }
                    if (NodeIdFieldType == "text" || NodeIdFieldType == "unicode")
                    {
                        k = dr.GetString(0);
                        if (NodeIdFieldType == "text")
                        {
                            idCollection = idCollection + "'" + k.Replace("'", "''") + "'";
                        }
                        else
                        {
                            idCollection = idCollection + "N'" + k.Replace("'", "''") + "'";
                        }
                    }
                    else
                    {
                        k = dr.GetInt32(0).ToString();
                        idCollection += k;
                    }
                }
                dr.Close();
            } while (idCollection != "");

            ResetIgnoreFields();
            return 1;
        }
        #endregion

        /// <summary>
        /// Opens its own connection in the shared Connection field. Connection and table failures
        /// come back as a message string instead of an exception; the factory lookup itself is not
        /// inside a try block.
        /// </summary>
        public string TestConnection()
        {
            string DbProived = this.ProviderName;
            DbProviderFactory dbFactory = DbProviderFactories.GetFactory(DbProived);

            sConnectionErrorMessage = "";

            #region TestConnection
            try
            {
                // The connection is closed before returning on a failure, so no open connection is
                // left behind when the message is returned.
                Connection = dbFactory.CreateConnection();

                Connection.ConnectionString = ConnectionString;
                Connection.Open();
            }
            catch (Exception ex)
            {
                if (Connection != null && Connection.State == ConnectionState.Open)
                {
                    Connection.Close();
                }
                sConnectionErrorMessage = "Incorrect connection string. Error: " + ex.Message;
                return sConnectionErrorMessage;
            }
            #endregion
            #region Select from table
            // Only the column schema is needed: the reader is opened for names and types and no
            // row is read, so an empty table passes this step.
            string query = "SELECT TOP 1 * FROM " + TableName;

            DbDataReader dr;
            DbCommand command = dbFactory.CreateCommand();
            command.CommandText = query;
            command.Connection = this.Connection;
            try
            {
                dr = command.ExecuteReader();
            }
            catch (Exception ex)
            {
                if (Connection.State == ConnectionState.Open)
                {
                    Connection.Close();
                }
                sConnectionErrorMessage = "Wrong table name in the \"TableName\" method. <br /> Error: " + ex.Message;
                return sConnectionErrorMessage;
            }
            #endregion
            #region Check table columns
            // Two tables keyed by labels naming the configuration methods; every entry starts
            // false and is set true when a matching column is found, so any column that is never
            // seen is reported.
            Hashtable check_fields = new Hashtable();
            Hashtable check_types = new Hashtable();

            // Refreshes the name and type snapshot so the check uses the current Fields settings.
            Init();

            check_fields.Add("FieldName_ID", false);
            check_fields.Add("FieldName_Parent", false);
            check_fields.Add("FieldName_Html", false);
            check_fields.Add("FieldName_Icon", false);
            check_fields.Add("FieldName_LevelIndex", false);
            check_fields.Add("FieldName_Expanded", false);
            check_fields.Add("FieldName_NodePosition", false);

            check_types.Add("FieldName_ID", false);
            check_types.Add("FieldName_Parent", false);
            check_types.Add("FieldName_Html", false);
            check_types.Add("FieldName_Icon", false);
            check_types.Add("FieldName_LevelIndex", false);
            check_types.Add("FieldName_Expanded", false);
            check_types.Add("FieldName_NodePosition", false);

            // Column names are compared with ==, so case must match exactly. A text or unicode
            // mapping needs a column of type System.String, and a "numeric" mapping needs any
            // other type. All other type strings never pass.
            for (int i = 0; i < dr.FieldCount; i++)
            {
                if (dr.GetName(i) == NodeIdField)
                {
                    check_fields["FieldName_ID"] = true;
                    if (((NodeIdFieldType == "text" || NodeIdFieldType == "unicode") && dr.GetFieldType(i).ToString() == "System.String") ||
                        (NodeIdFieldType == "numeric" && dr.GetFieldType(i).ToString() != "System.String"))
                    {
                        check_types["FieldName_ID"] = true;
                    }
                }
                else if (dr.GetName(i) == NodeParentField)
                {
                    check_fields["FieldName_Parent"] = true;
                    if (((NodeParentFieldType == "text" || NodeParentFieldType == "unicode") && dr.GetFieldType(i).ToString() == "System.String") ||
                        (NodeParentFieldType == "numeric" && dr.GetFieldType(i).ToString() != "System.String"))
                    {
                        check_types["FieldName_Parent"] = true;
                    }
                }
                else if (dr.GetName(i) == NodeHtmlField)
                {
                    check_fields["FieldName_Html"] = true;
                    if (((NodeHtmlFieldType == "text" || NodeHtmlFieldType == "unicode") && dr.GetFieldType(i).ToString() == "System.String") ||
                        (NodeHtmlFieldType == "numeric" && dr.GetFieldType(i).ToString() != "System.String"))
                    {
                        check_types["FieldName_Html"] = true;
                    }
                }
                else if (dr.GetName(i) == NodeIconField)
                {
                    check_fields["FieldName_Icon"] = true;
                    if (((NodeIconFieldType == "text" || NodeIconFieldType == "unicode") && dr.GetFieldType(i).ToString() == "System.String") ||
                        (NodeIconFieldType == "numeric" && dr.GetFieldType(i).ToString() != "System.String"))
                    {
                        check_types["FieldName_Icon"] = true;
                    }
                }
                else if (dr.GetName(i) == NodeLevelIndexField)
                {
                    check_fields["FieldName_LevelIndex"] = true;
                    if (((NodeLevelIndexFieldType == "text" || NodeLevelIndexFieldType == "unicode") && dr.GetFieldType(i).ToString() == "System.String") ||
                        (NodeLevelIndexFieldType == "numeric" && dr.GetFieldType(i).ToString() != "System.String"))
                    {
                        check_types["FieldName_LevelIndex"] = true;
                    }
                }
                else if (dr.GetName(i) == NodeExpandedField)
                {
                    check_fields["FieldName_Expanded"] = true;
                    if (((NodeExpandedFieldType == "text" || NodeExpandedFieldType == "unicode") && dr.GetFieldType(i).ToString() == "System.String") ||
                        (NodeExpandedFieldType == "numeric" && dr.GetFieldType(i).ToString() != "System.String"))
                    {
                        check_types["FieldName_Expanded"] = true;
                    }
                }
                else if (dr.GetName(i) == NodePositionField)
                {
                    check_fields["FieldName_NodePosition"] = true;
                    if (((NodePositionFieldType == "text" || NodePositionFieldType == "unicode") && dr.GetFieldType(i).ToString() == "System.String") ||
                        (NodePositionFieldType == "numeric" && dr.GetFieldType(i).ToString() != "System.String"))
                    {
                        check_types["FieldName_NodePosition"] = true;
                    }
                }
            }
            // The reader is closed before the messages are built; the connection is still open and
            // is closed below.
            dr.Close();
            // Hashtable enumeration order is unspecified, so the order of the reported lines can
            // differ between runs.
            foreach (DictionaryEntry dt in check_fields)
            {
                if (!(bool)dt.Value)
                {
                    sConnectionErrorMessage += "Wrong field name in the \"" + dt.Key + "\" method. <br />";
                }
            }
            foreach (DictionaryEntry dt in check_types)
            {
                if (!(bool)dt.Value)
                {
                    sConnectionErrorMessage += "Wrong field type in the \"" + dt.Key + "\" method. <br />";
                }
            }

            // No missing name and no type mismatch was recorded, so the result is the success
            // text.
            if (sConnectionErrorMessage == String.Empty)
            {
                sConnectionErrorMessage = "Connection is OK"; ;
            }

            // On the column-check path this is the only place the connection is closed.
            if (Connection.State == ConnectionState.Open)
            {
                Connection.Close();
            }

            return sConnectionErrorMessage;
            #endregion
        }

        /// <summary>
        /// Runs the event stored in the EventType property.
        /// </summary>
        public string ExecuteEvent()
        {
            return ExecuteEvent(EventType);
        }

        /// <summary>
        /// Opens the connection before the try block, so an open failure propagates before any
        /// handler runs. The result is returned as a string: "1" on success, "0" when a node lookup
        /// found no row, or the MAX id from AddNode when the ID column is ignored.
        /// </summary>
        public string ExecuteEvent(EventTypes eventtype)
        {
            DbProviderFactory dbFactory = GetDbFactory();

            Connection = dbFactory.CreateConnection();
            Connection.ConnectionString = ConnectionString;
            Connection.Open();

            int ret = 0;
            try
            {
            // Each handler does its own Init; the dispatch only picks which one uses the open
            // Connection.
            switch (eventtype)
            {
                case EventTypes.Add:
                    ret = AddNode();
                    break;
                case EventTypes.Edit:
                    ret = EditNode();
                    break;
                case EventTypes.Remove:
                    ret = RemoveNode();
                    break;
                case EventTypes.UpdateLevel:
                    ret = UpdateLevel();
                    break;
                case EventTypes.MoveNode:
                    ret = MoveNode();
                    break;
                default:
                    // Reached only for values outside the defined members, for example an integer
                    // cast to EventTypes.
                    throw new Exception("Event " + eventtype + " is invalid or not supported.");
            }
            }
            finally
            {
            // Runs whether the handler returned or threw, so the connection is not left open.
            if (Connection.State == ConnectionState.Open)
            {
                Connection.Close();
            }
            }
            return ret.ToString();
        }
        #endregion

        #region Properties
        /// <summary>
        /// Concatenated directly into every query the class builds.
        /// </summary>
        public string TableName
        {
            get
            {
                return _TableName;
            }
            set
            {
                _TableName = value;
            }
        }
        
        /// <summary>
        /// Replacing the collection discards all configured mappings and extra columns, including
        /// the constructor's defaults.
        /// </summary>
        public FieldCollection Fields
        {
            get
            {
                return _Fields;
            }
            set
            {
                _Fields = value;
            }
        }

        public EventTypes EventType
        {
            get
            {
                return _EventType;
            }
            set
            {
                _EventType = value;
            }
        }

        public string ConnectionString
        {
            get
            {
                return _ConnectionString;
            }
            set
            {
                _ConnectionString = value;
            }
        }

        public string ProviderName
        {
            get
            {
                return _ProviderName;
            }
            set
            {
                _ProviderName = value;
            }
        }

        /// <summary>
        /// Read by AddNode, RemoveNode, MoveNode and UpdateLevel at the time they run, so it can be
        /// changed between events.
        /// </summary>
        public bool KeepNodePosition
        {
            get
            {
                return _KeepNodePosition;
            }
            set
            {
                _KeepNodePosition = value;
            }
        }

        #endregion

        #region CField class
        /// <summary>
        /// One column mapping: the database column name, its type string, the value for the next
        /// event, and an Ignore flag.
        /// </summary>
        public class CField
        {
            string _DbFieldName;
            string _DbFieldType;
            string _Value;
            bool _Ignore;

            public CField()
            {
                _DbFieldName = "";
                _DbFieldType = "";
                _Value = "";
                _Ignore = false;
            }

            public string DbFieldName
            {
                get { return _DbFieldName; }
                set { _DbFieldName = value; }
            }

            public string DbFieldType
            {
                get { return _DbFieldType; }
                set { _DbFieldType = value; }
            }

            public string Value
            {
                get { return _Value; }
                set { _Value = value; }
            }

            /// <summary>
            /// For standard fields, AddNode leaves out any column whose flag is true, and EditNode
            /// checks only the HTMLValue flag. The handlers do not read this flag on extra fields.
            /// </summary>
            public bool Ignore
            {
                get { return _Ignore; }
                set { _Ignore = value; }
            }
            /// <summary>
            /// Set response properties
            /// </summary>
            /// <param name="dbFieldName">Database field name</param>
            /// <param name="dbFieldType">Database field type: "text", "unicode", "numeric"</param>
            public void SetProperties(string dbFieldName, string dbFieldType)
            {
                // Changes only the name and type; Value and Ignore keep their current settings.
                _DbFieldName = dbFieldName;
                _DbFieldType = dbFieldType;
            }
        }

        #endregion

        #region CField collection class
        /// <summary>
        /// Hashtable that holds the standard fields under enum keys and extra fields under their
        /// column-name strings, so each kind is reachable only by its own key type.
        /// </summary>
        public class FieldCollection
        {
            readonly Hashtable _innerList = new Hashtable();

            /// <summary>
            /// Set by the first Add and not cleared anywhere in this class. It tells AddNode and
            /// EditNode to include the AdditionalData columns.
            /// </summary>
            internal bool UseAdditionalData;
            internal ArrayList AdditionalData = new ArrayList();

            public FieldCollection()
            {
                _innerList.Add(StandardFields.ID, new CField());
                _innerList.Add(StandardFields.ParentID, new CField());
                _innerList.Add(StandardFields.HTMLValue, new CField());
                _innerList.Add(StandardFields.Icon, new CField());
                _innerList.Add(StandardFields.Level, new CField());
                _innerList.Add(StandardFields.Expanded, new CField());
                _innerList.Add(StandardFields.NodePosition, new CField());
            }

            /// <summary>
            /// Returns one of the seven entries created by the constructor.
            /// </summary>
            public CField this[StandardFields oKey]
            {
                get
                {
                    return (CField)_innerList[oKey];
                }
            }
            
            /// <summary>
            /// Finds only extra fields added by name; a standard column name such as "NodeID"
            /// returns null because those entries are stored under enum keys.
            /// </summary>
            public CField this[string oKey]
            {
                get
                {
                    return (CField)_innerList[oKey];
                }
            }

            /// <summary>
            /// Use this method to add additional fields to your tree
            /// You can use this method to add information to tree that can be used to 
            /// display other things or serve other purposes.
            /// </summary>
            /// <param name="FieldName">Name of the database table field</param>
            /// <param name="FieldType">Type of the field: "text", "unicode", "numeric"</param>
            public void Add(string FieldName, string FieldType)
            {
                // The new entry starts with an empty value. Hashtable.Add throws ArgumentException
                // if the same name is added twice.
                CField cf = new CField();
                cf.DbFieldName = FieldName;
                cf.DbFieldType = FieldType;
                cf.Value = "";
                _innerList.Add(FieldName, cf);
                AdditionalData.Add(cf);
                UseAdditionalData = true;
            }

            /// <summary>
            /// Use this method to add additional fields to your tree
            /// You can use this method to add information to tree that can be used to 
            /// display other things or serve other purposes.
            /// </summary>
            /// <param name="FieldName">Name of the database table field</param>
            /// <param name="Type">Type of the field: "text", "unicode", "numeric"</param>
            /// <param name="Data">Value of the database table field</param>
            public void Add(string FieldName, string Type, string Data)
            {
                // Same as the two-argument Add, but the value is set right away. The entry goes
                // into both the keyed table and the ordered AdditionalData list, whose order sets
                // the column order in the generated SQL.
                CField cf = new CField();
                cf.DbFieldName = FieldName;
                cf.DbFieldType = Type;
                cf.Value = Data;
                _innerList.Add(FieldName, cf);
                AdditionalData.Add(cf);
                UseAdditionalData = true;
            }
        }
        #endregion
    }
}
