/*
 * Holds authors and the payments owed to them in memory as an ADO.NET DataSet with two typed
 * tables, Author and Payment, linked by AuthorID. InitClass builds both tables and their columns,
 * then joins them with a foreign key constraint and a relation of the same name. Both constructors
 * run it first, so the schema exists before any data arrives, whether the set is made with new or
 * rebuilt from serialized data. Each table makes its own row type, so rows come back as AuthorRow
 * or PaymentRow, whose properties cast column values and report nulls through Is...Null methods.
 * Row events from the base tables are passed on as typed events that carry the row and its action.
 */
namespace Dorbevel.Payments {
using System;
using System.Data;
using System.IO;
using System.Xml;
using System.Runtime.Serialization;

    /// <summary>
    /// Serializable, together with the private serialization constructor, lets the whole set, data
    /// included, go through binary serialization.
    /// </summary>
    [Serializable()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class DorbevelAuthors : DataSet {
        
        /// <summary>
        /// Set once by InitClass and never replaced, so the Author and Payment properties always
        /// return the same tables that sit in Tables.
        /// </summary>
        private AuthorDataTable tableAuthor;
        
        private PaymentDataTable tablePayment;
        
        /// <summary>
        /// Kept only so InitClass can add it to Relations; the row classes find the relation again
        /// by its name, not through this field.
        /// </summary>
        private DataRelation relationAuthorToPaymentRel;
        
        /// <summary>
        /// Builds the empty schema. Add authors before their payments: while constraints are
        /// enforced, the foreign key rejects a payment whose AuthorID has no matching author.
        /// </summary>
        public DorbevelAuthors() {
            this.InitClass();
        }
        
        /// <summary>
        /// InitClass runs before GetSerializationData so that the tables, columns and constraints
        /// the stored data is loaded into already exist.
        /// </summary>
        private DorbevelAuthors(SerializationInfo info, StreamingContext context) {
            this.InitClass();
            this.GetSerializationData(info, context);
        }
        
        /// <summary>
        /// Hidden from the property grid; Content visibility tells the designer to treat the
        /// table's contents, not the reference, as what the property holds.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)]
        public AuthorDataTable Author {
            get {
                return this.tableAuthor;
            }
        }
        
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)]
        public PaymentDataTable Payment {
            get {
                return this.tablePayment;
            }
        }
        
        /// <summary>
        /// Returning false here and in ShouldSerializeRelations keeps the designer from writing out
        /// Tables and Relations, since InitClass rebuilds both on every construction.
        /// </summary>
        protected override bool ShouldSerializeTables() {
            return false;
        }
        
        protected override bool ShouldSerializeRelations() {
            return false;
        }
        
        /// <summary>
        /// IgnoreSchema loads only the data into the schema InitClass built; any inline schema in
        /// the XML is skipped, and elements that match none of these tables or columns are dropped
        /// rather than adding new ones.
        /// </summary>
        protected override void ReadXmlSerializable(XmlReader reader) {
            this.ReadXml(reader, XmlReadMode.IgnoreSchema);
        }
        
        /// <summary>
        /// Produces the schema by writing it as XML into a memory stream and parsing that text back
        /// into an XmlSchema object.
        /// </summary>
        protected override System.Xml.Schema.XmlSchema GetSchemaSerializable() {
            MemoryStream stream = new MemoryStream();
            this.WriteXmlSchema(new XmlTextWriter(stream, null));
            // Rewinding is required: after writing, the position sits at the end, and the reader
            // would start there and find no content.
            stream.Position = 0;
            return System.Xml.Schema.XmlSchema.Read(new XmlTextReader(stream), null);
        }
        
        private void InitClass() {
            // The set name becomes the root element name of the XML this set writes; the empty
            // namespace leaves that XML unqualified.
            this.DataSetName = "DorbevelAuthors";
            this.Namespace = "";
            this.tableAuthor = new AuthorDataTable();
            this.Tables.Add(this.tableAuthor);
            this.tablePayment = new PaymentDataTable();
            this.Tables.Add(this.tablePayment);
            // Both tables must already be in Tables before the constraint refers to their columns.
            // The constraint goes on the child table; under the default rules, a changed or
            // deleted author AuthorID cascades to its payments. A payment whose AuthorID is
            // missing from Author is rejected. A null AuthorID in a payment passes the check.
            ForeignKeyConstraint fkc;
            fkc = new ForeignKeyConstraint("AuthorToPaymentRel", new DataColumn[] {
                        this.tableAuthor.AuthorIDColumn}, new DataColumn[] {
                        this.tablePayment.AuthorIDColumn});
            this.tablePayment.Constraints.Add(fkc);
            // The final false stops the relation from creating constraints of its own, since the
            // foreign key above already exists. GetPaymentRows and PaymentRow.AuthorRow navigate
            // this relation by its name.
            this.relationAuthorToPaymentRel = new DataRelation("AuthorToPaymentRel", new DataColumn[] {
                        this.tableAuthor.AuthorIDColumn}, new DataColumn[] {
                        this.tablePayment.AuthorIDColumn}, false);
            this.Relations.Add(this.relationAuthorToPaymentRel);
        }
        
        /// <summary>
        /// Like ShouldSerializeTables, these keep the designer from serializing the two table
        /// properties separately.
        /// </summary>
        private bool ShouldSerializeAuthor() {
            return false;
        }
        
        private bool ShouldSerializePayment() {
            return false;
        }
        
        /// <summary>
        /// Typed handlers let listeners receive AuthorRow or PaymentRow directly instead of casting
        /// from DataRowChangeEventArgs.
        /// </summary>
        public delegate void AuthorRowChangeEventHandler(object sender, AuthorRowChangeEvent e);
        
        public delegate void PaymentRowChangeEventHandler(object sender, PaymentRowChangeEvent e);
        
        /// <summary>
        /// The column order set in InitClass fixes the order of values in AddAuthorRow's ItemArray.
        /// It also makes column 0 the AuthorID that AddPaymentRow reads from its parent row.
        /// </summary>
        public class AuthorDataTable : DataTable, System.Collections.IEnumerable {
            
            private DataColumn columnAuthorID;

            private DataColumn columnAuthor_FirstName;

            private DataColumn columnAuthor_LastName;

            /// <summary>
            /// Internal, so these tables are only created by the DataSet's own InitClass.
            /// </summary>
            internal AuthorDataTable() : 
                    base("Author") {
                this.InitClass();
            }
            
            /// <summary>
            /// Counts everything in Rows, including rows marked deleted but not yet accepted.
            /// </summary>
            [System.ComponentModel.Browsable(false)]
            public int Count {
                get {
                    return this.Rows.Count;
                }
            }

            internal DataColumn AuthorIDColumn {
                get {
                    return this.columnAuthorID;
                }
            }
            
            internal DataColumn Author_FirstNameColumn {
                get {
                    return this.columnAuthor_FirstName;
                }
            }
            
            internal DataColumn Author_LastNameColumn {
                get {
                    return this.columnAuthor_LastName;
                }
            }
            
            /// <summary>
            /// An index outside 0 to Count minus 1 throws from Rows before the cast is reached.
            /// </summary>
            public AuthorRow this[int index] {
                get {
                    return ((AuthorRow)(this.Rows[index]));
                }
            }
            
            /// <summary>
            /// Each of these four events is raised only when a handler is attached, and only after
            /// the matching untyped base event.
            /// </summary>
            public event AuthorRowChangeEventHandler AuthorRowChanged;
            
            public event AuthorRowChangeEventHandler AuthorRowChanging;
            
            public event AuthorRowChangeEventHandler AuthorRowDeleted;
            
            public event AuthorRowChangeEventHandler AuthorRowDeleting;
            
            public void AddAuthorRow(AuthorRow row) {
                this.Rows.Add(row);
            }
            
            /// <summary>
            /// Makes a detached AuthorRow, fills the three columns by position and adds it. Adding
            /// runs the unique check on AuthorID and raises the changing and changed events.
            /// Example: calling AddAuthorRow(7, "A", "B") twice throws a ConstraintException on the
            /// second call, and only one row with AuthorID 7 remains.
            /// </summary>
            public AuthorRow AddAuthorRow(int AuthorID, string Author_FirstName, string Author_LastName) {
                AuthorRow rowAuthorRow = ((AuthorRow)(this.NewRow()));
                rowAuthorRow.ItemArray = new object[] {
                        AuthorID,
                        Author_FirstName,
                        Author_LastName};
                this.Rows.Add(rowAuthorRow);
                return rowAuthorRow;
            }
            
            /// <summary>
            /// Enumerates Rows, so a foreach over the table yields objects whose runtime type is
            /// AuthorRow.
            /// </summary>
            public System.Collections.IEnumerator GetEnumerator() {
                return this.Rows.GetEnumerator();
            }
            
            private void InitClass() {
                this.columnAuthorID = new DataColumn("AuthorID", typeof(int), "", System.Data.MappingType.Element);
                // Unique makes AuthorID the key that the foreign key in the DataSet's InitClass
                // points at; a second row with an existing author ID is rejected.
                this.columnAuthorID.Unique = true;
                base.Columns.Add(this.columnAuthorID);
                this.columnAuthor_FirstName = new DataColumn("Author_FirstName", typeof(string), "", System.Data.MappingType.Element);
                base.Columns.Add(this.columnAuthor_FirstName);
                this.columnAuthor_LastName = new DataColumn("Author_LastName", typeof(string), "", System.Data.MappingType.Element);
                base.Columns.Add(this.columnAuthor_LastName);
            }
            
            public AuthorRow NewAuthorRow() {
                return ((AuthorRow)(this.NewRow()));
            }
            
            /// <summary>
            /// NewRow calls this, so rows from NewAuthorRow, AddAuthorRow and ReadXml are all
            /// AuthorRow, and the casts in the indexer and event handlers hold.
            /// </summary>
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder) {
                return new AuthorRow(builder);
            }
            
            /// <summary>
            /// The row type decides the element type of row arrays the table builds, so arrays such
            /// as those from Select can be cast to AuthorRow[].
            /// </summary>
            protected override System.Type GetRowType() {
                return typeof(AuthorRow);
            }
            
            /// <summary>
            /// The base call comes first, so untyped RowChanged handlers run before typed ones.
            /// </summary>
            protected override void OnRowChanged(DataRowChangeEventArgs e) {
                base.OnRowChanged(e);
                if ((this.AuthorRowChanged != null)) {
                    this.AuthorRowChanged(this, new AuthorRowChangeEvent(((AuthorRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// Changing and Deleting are raised before the row is altered, so an exception from a
            /// handler stops the change.
            /// </summary>
            protected override void OnRowChanging(DataRowChangeEventArgs e) {
                base.OnRowChanging(e);
                if ((this.AuthorRowChanging != null)) {
                    this.AuthorRowChanging(this, new AuthorRowChangeEvent(((AuthorRow)(e.Row)), e.Action));
                }
            }
            
            protected override void OnRowDeleted(DataRowChangeEventArgs e) {
                base.OnRowDeleted(e);
                if ((this.AuthorRowDeleted != null)) {
                    this.AuthorRowDeleted(this, new AuthorRowChangeEvent(((AuthorRow)(e.Row)), e.Action));
                }
            }
            
            protected override void OnRowDeleting(DataRowChangeEventArgs e) {
                base.OnRowDeleting(e);
                if ((this.AuthorRowDeleting != null)) {
                    this.AuthorRowDeleting(this, new AuthorRowChangeEvent(((AuthorRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// Rows.Remove takes the row out of the collection rather than only marking it deleted,
            /// so no deleted row is left behind.
            /// </summary>
            public void RemoveAuthorRow(AuthorRow row) {
                this.Rows.Remove(row);
            }
        }
        
        /// <summary>
        /// PaymentID has no unique setting, so two payments may share an ID; AuthorID is the child
        /// column of the foreign key.
        /// </summary>
        public class PaymentDataTable : DataTable, System.Collections.IEnumerable {
            
            private DataColumn columnAuthorID;

            private DataColumn columnPaymentID;

            private DataColumn columnPayment;

            private DataColumn columnPaid;

            internal PaymentDataTable() : 
                    base("Payment") {
                this.InitClass();
            }
            
            [System.ComponentModel.Browsable(false)]
            public int Count {
                get {
                    return this.Rows.Count;
                }
            }

            internal DataColumn AuthorIDColumn {
                get {
                    return this.columnAuthorID;
                }
            }
            
            internal DataColumn PaymentIDColumn {
                get {
                    return this.columnPaymentID;
                }
            }
            
            internal DataColumn PaymentColumn {
                get {
                    return this.columnPayment;
                }
            }
            
            internal DataColumn PaidColumn {
                get {
                    return this.columnPaid;
                }
            }
            
            public PaymentRow this[int index] {
                get {
                    return ((PaymentRow)(this.Rows[index]));
                }
            }
            
            public event PaymentRowChangeEventHandler PaymentRowChanged;
            
            public event PaymentRowChangeEventHandler PaymentRowChanging;
            
            public event PaymentRowChangeEventHandler PaymentRowDeleted;
            
            public event PaymentRowChangeEventHandler PaymentRowDeleting;
            
            public void AddPaymentRow(PaymentRow row) {
                this.Rows.Add(row);
            }
            
            /// <summary>
            /// Takes AuthorID from column 0 of the parent row rather than a raw number, so the new
            /// payment points at that author; a null parent throws before any row is added. Values
            /// follow the column order of InitClass. Example: with author 7 present,
            /// AddPaymentRow(author7, 1, 250m, false) adds a payment with AuthorID 7. If author 7
            /// is not in Author, the foreign key rejects it.
            /// </summary>
            public PaymentRow AddPaymentRow(AuthorRow parentAuthorRowByAuthorToPaymentRel, int PaymentID, decimal Payment, bool Paid) {
                PaymentRow rowPaymentRow = ((PaymentRow)(this.NewRow()));
                rowPaymentRow.ItemArray = new object[] {
                        parentAuthorRowByAuthorToPaymentRel[0],
                        PaymentID,
                        Payment,
                        Paid};
                this.Rows.Add(rowPaymentRow);
                return rowPaymentRow;
            }
            
            public System.Collections.IEnumerator GetEnumerator() {
                return this.Rows.GetEnumerator();
            }
            
            private void InitClass() {
                this.columnAuthorID = new DataColumn("AuthorID", typeof(int), "", System.Data.MappingType.Element);
                base.Columns.Add(this.columnAuthorID);
                this.columnPaymentID = new DataColumn("PaymentID", typeof(int), "", System.Data.MappingType.Element);
                base.Columns.Add(this.columnPaymentID);
                this.columnPayment = new DataColumn("Payment", typeof(decimal), "", System.Data.MappingType.Element);
                base.Columns.Add(this.columnPayment);
                this.columnPaid = new DataColumn("Paid", typeof(bool), "", System.Data.MappingType.Element);
                base.Columns.Add(this.columnPaid);
            }
            
            public PaymentRow NewPaymentRow() {
                return ((PaymentRow)(this.NewRow()));
            }
            
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder) {
                return new PaymentRow(builder);
            }
            
            /// <summary>
            /// The row type lets GetChildRows build a PaymentRow array, which GetPaymentRows casts
            /// directly.
            /// </summary>
            protected override System.Type GetRowType() {
                return typeof(PaymentRow);
            }
            
            protected override void OnRowChanged(DataRowChangeEventArgs e) {
                base.OnRowChanged(e);
                if ((this.PaymentRowChanged != null)) {
                    this.PaymentRowChanged(this, new PaymentRowChangeEvent(((PaymentRow)(e.Row)), e.Action));
                }
            }
            
            protected override void OnRowChanging(DataRowChangeEventArgs e) {
                base.OnRowChanging(e);
                if ((this.PaymentRowChanging != null)) {
                    this.PaymentRowChanging(this, new PaymentRowChangeEvent(((PaymentRow)(e.Row)), e.Action));
                }
            }
            
            protected override void OnRowDeleted(DataRowChangeEventArgs e) {
                base.OnRowDeleted(e);
                if ((this.PaymentRowDeleted != null)) {
                    this.PaymentRowDeleted(this, new PaymentRowChangeEvent(((PaymentRow)(e.Row)), e.Action));
                }
            }
            
            protected override void OnRowDeleting(DataRowChangeEventArgs e) {
                base.OnRowDeleting(e);
                if ((this.PaymentRowDeleting != null)) {
                    this.PaymentRowDeleting(this, new PaymentRowChangeEvent(((PaymentRow)(e.Row)), e.Action));
                }
            }
            
            public void RemovePaymentRow(PaymentRow row) {
                this.Rows.Remove(row);
            }
        }
        
        /// <remarks>
        ///Represents strongly named DataRow class.
        ///</remarks>
        public class AuthorRow : DataRow {
            
            private AuthorDataTable tableAuthor;

            /// <summary>
            /// Caches the owning table so the properties can reach its column objects without a
            /// lookup on each access.
            /// </summary>
            internal AuthorRow(DataRowBuilder rb) : 
                    base(rb) {
                this.tableAuthor = ((AuthorDataTable)(this.Table));
            }
            
            /// <summary>
            /// On a null column, the cast of DBNull to int throws InvalidCastException, which is
            /// rethrown as StrongTypingException. Call IsAuthorIDNull first when the value may be
            /// missing. Every typed getter in both row classes behaves the same way.
            /// </summary>
            public int AuthorID {
                get {
                    try {
                        return ((int)(this[this.tableAuthor.AuthorIDColumn]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException("Cannot get value because it is DBNull.", e);
                    }
                }
                set {
                    this[this.tableAuthor.AuthorIDColumn] = value;
                }
            }
            
            public string Author_FirstName {
                get {
                    try {
                        return ((string)(this[this.tableAuthor.Author_FirstNameColumn]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException("Cannot get value because it is DBNull.", e);
                    }
                }
                set {
                    this[this.tableAuthor.Author_FirstNameColumn] = value;
                }
            }
            
            public string Author_LastName {
                get {
                    try {
                        return ((string)(this[this.tableAuthor.Author_LastNameColumn]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException("Cannot get value because it is DBNull.", e);
                    }
                }
                set {
                    this[this.tableAuthor.Author_LastNameColumn] = value;
                }
            }
            
            public bool IsAuthorIDNull() {
                return this.IsNull(this.tableAuthor.AuthorIDColumn);
            }
            
            public void SetAuthorIDNull() {
                // DBNull, not C# null, is what marks the column empty for IsNull and for the
                // getters above.
                this[this.tableAuthor.AuthorIDColumn] = System.Convert.DBNull;
            }
            
            public bool IsAuthor_FirstNameNull() {
                return this.IsNull(this.tableAuthor.Author_FirstNameColumn);
            }
            
            public void SetAuthor_FirstNameNull() {
                this[this.tableAuthor.Author_FirstNameColumn] = System.Convert.DBNull;
            }
            
            public bool IsAuthor_LastNameNull() {
                return this.IsNull(this.tableAuthor.Author_LastNameColumn);
            }
            
            public void SetAuthor_LastNameNull() {
                this[this.tableAuthor.Author_LastNameColumn] = System.Convert.DBNull;
            }
            
            /// <summary>
            /// Finds the relation by name on the table, so this string must match the name used in
            /// InitClass. Example: author 7 with payments 1 and 2 gets a two-element array; an
            /// author with no payments gets an empty array.
            /// </summary>
            public PaymentRow[] GetPaymentRows() {
                return ((PaymentRow[])(this.GetChildRows(this.Table.ChildRelations["AuthorToPaymentRel"])));
            }
        }
        
        /// <remarks>
        ///Represents strongly named DataRow class.
        ///</remarks>
        public class PaymentRow : DataRow {
            
            private PaymentDataTable tablePayment;

            internal PaymentRow(DataRowBuilder rb) : 
                    base(rb) {
                this.tablePayment = ((PaymentDataTable)(this.Table));
            }
            
            public int AuthorID {
                get {
                    try {
                        return ((int)(this[this.tablePayment.AuthorIDColumn]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException("Cannot get value because it is DBNull.", e);
                    }
                }
                set {
                    this[this.tablePayment.AuthorIDColumn] = value;
                }
            }
            
            public int PaymentID {
                get {
                    try {
                        return ((int)(this[this.tablePayment.PaymentIDColumn]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException("Cannot get value because it is DBNull.", e);
                    }
                }
                set {
                    this[this.tablePayment.PaymentIDColumn] = value;
                }
            }
            
            /// <summary>
            /// Decimal stores an amount such as 250.10 exactly, with no binary rounding.
            /// </summary>
            public decimal Payment {
                get {
                    try {
                        return ((decimal)(this[this.tablePayment.PaymentColumn]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException("Cannot get value because it is DBNull.", e);
                    }
                }
                set {
                    this[this.tablePayment.PaymentColumn] = value;
                }
            }
            
            public bool Paid {
                get {
                    try {
                        return ((bool)(this[this.tablePayment.PaidColumn]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException("Cannot get value because it is DBNull.", e);
                    }
                }
                set {
                    this[this.tablePayment.PaidColumn] = value;
                }
            }
            
            /// <summary>
            /// Uses the same named relation as GetPaymentRows. The getter returns null when no
            /// author has this row's AuthorID. The setter copies the given author's AuthorID into
            /// this row.
            /// </summary>
            public AuthorRow AuthorRow {
                get {
                    return ((AuthorRow)(this.GetParentRow(this.Table.ParentRelations["AuthorToPaymentRel"])));
                }
                set {
                    this.SetParentRow(value, this.Table.ParentRelations["AuthorToPaymentRel"]);
                }
            }
            
            public bool IsAuthorIDNull() {
                return this.IsNull(this.tablePayment.AuthorIDColumn);
            }
            
            public void SetAuthorIDNull() {
                this[this.tablePayment.AuthorIDColumn] = System.Convert.DBNull;
            }
            
            public bool IsPaymentIDNull() {
                return this.IsNull(this.tablePayment.PaymentIDColumn);
            }
            
            public void SetPaymentIDNull() {
                this[this.tablePayment.PaymentIDColumn] = System.Convert.DBNull;
            }
            
            public bool IsPaymentNull() {
                return this.IsNull(this.tablePayment.PaymentColumn);
            }
            
            public void SetPaymentNull() {
                this[this.tablePayment.PaymentColumn] = System.Convert.DBNull;
            }
            
            public bool IsPaidNull() {
                return this.IsNull(this.tablePayment.PaidColumn);
            }
            
            public void SetPaidNull() {
                this[this.tablePayment.PaidColumn] = System.Convert.DBNull;
            }
        }
        
        /// <summary>
        /// Carries the row and action that AuthorDataTable passes on from the base event, so
        /// handlers can tell, for example, an Add from a Change without casting.
        /// </summary>
        public class AuthorRowChangeEvent : EventArgs {
            
            private AuthorRow eventRow;

            private DataRowAction eventAction;
            
            public AuthorRowChangeEvent(AuthorRow row, DataRowAction action) {
                this.eventRow = row;
                this.eventAction = action;
            }
            
            public AuthorRow Row {
                get {
                    return this.eventRow;
                }
            }
            
            public DataRowAction Action {
                get {
                    return this.eventAction;
                }
            }
        }
        
        /// <summary>
        /// Payment counterpart of AuthorRowChangeEvent, built by PaymentDataTable's four row event
        /// overrides.
        /// </summary>
        public class PaymentRowChangeEvent : EventArgs {
            
            private PaymentRow eventRow;

            private DataRowAction eventAction;
            
            public PaymentRowChangeEvent(PaymentRow row, DataRowAction action) {
                this.eventRow = row;
                this.eventAction = action;
            }
            
            public PaymentRow Row {
                get {
                    return this.eventRow;
                }
            }
            
            public DataRowAction Action {
                get {
                    return this.eventAction;
                }
            }
        }
    }
}
