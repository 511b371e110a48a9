// Stand-in for the LLBLGen Pro runtime, adapter model (SD.LLBLGen.Pro.ORMSupportClasses): entities with
// change-tracked fields, entity collections, field = value predicates, sort clauses, prefetch paths and
// the data access adapter that fetches, saves and deletes them. The generated code of a project (its
// DataAccessAdapter, entities and field classes) says which table and column each field maps to; this
// runtime turns the calls into SQL for MariaDB through MySqlConnector.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using MySqlConnector;

namespace SD.LLBLGen.Pro.ORMSupportClasses
{
    public interface IEntityField2
    {
        string Name { get; }
        string ContainingObjectName { get; }
        Type DataType { get; }
        bool IsPrimaryKey { get; }
        object CurrentValue { get; set; }
        bool IsChanged { get; set; }
    }

    /// <summary>A field of an entity, or (from the generated field classes) a field used in a predicate or sort.</summary>
    public class EntityField2 : IEntityField2
    {
        public EntityField2(string name, Type dataType, string containingObjectName, bool isPrimaryKey)
        {
            Name = name; DataType = dataType; ContainingObjectName = containingObjectName; IsPrimaryKey = isPrimaryKey;
        }

        public string Name { get; private set; }
        public string ContainingObjectName { get; private set; }
        public Type DataType { get; private set; }
        public bool IsPrimaryKey { get; private set; }
        public object CurrentValue { get; set; }
        public bool IsChanged { get; set; }

        /// <summary>field = value builds a predicate, as in LLBLGen.</summary>
        public static FieldCompareValuePredicate operator ==(EntityField2 field, object value)
        {
            return new FieldCompareValuePredicate(field, ComparisonOperator.Equal, value);
        }

        public static FieldCompareValuePredicate operator !=(EntityField2 field, object value)
        {
            return new FieldCompareValuePredicate(field, ComparisonOperator.NotEqual, value);
        }

        public override bool Equals(object obj) { return ReferenceEquals(this, obj); }
        public override int GetHashCode() { return Name.GetHashCode(); }

        internal static object ToStored(object value, Type type)
        {
            if (value == null || value == DBNull.Value) return null;
            if (value is Enum) value = Convert.ChangeType(value, Enum.GetUnderlyingType(value.GetType()));
            Type target = Nullable.GetUnderlyingType(type) ?? type;
            if (target.IsInstanceOfType(value)) return value;
            if (target == typeof(bool) && !(value is string)) return Convert.ToInt64(value) != 0;
            return Convert.ChangeType(value, target);
        }
    }

    public class EntityFields2 : IEnumerable
    {
        private readonly List<IEntityField2> fields = new List<IEntityField2>();

        public int Count { get { return fields.Count; } }
        public IEntityField2 this[int index] { get { return fields[index]; } }
        public IEntityField2 this[string name] { get { return fields.Find(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase)); } }
        public void Add(IEntityField2 field) { fields.Add(field); }
        public IEnumerator GetEnumerator() { return fields.GetEnumerator(); }
    }

    public interface IEntity2
    {
        string LLBLGenProEntityName { get; }
        EntityFields2 Fields { get; }
        bool IsNew { get; set; }
        bool IsDirty { get; set; }
        IEntityCollection2 GetRelatedCollection(string name);
    }

    /// <summary>Base of the generated entities: fields with change tracking, new/dirty state and related collections.</summary>
    public abstract class EntityBase2 : IEntity2
    {
        private readonly EntityFields2 fields = new EntityFields2();
        private readonly Dictionary<string, IEntityCollection2> related = new Dictionary<string, IEntityCollection2>(StringComparer.OrdinalIgnoreCase);

        protected EntityBase2(string entityName)
        {
            LLBLGenProEntityName = entityName;
            IsNew = true;
        }

        public string LLBLGenProEntityName { get; private set; }
        public EntityFields2 Fields { get { return fields; } }
        public bool IsNew { get; set; }
        public bool IsDirty { get; set; }

        protected void AddField(string name, Type dataType, bool isPrimaryKey)
        {
            fields.Add(new EntityField2(name, dataType, LLBLGenProEntityName, isPrimaryKey));
        }

        protected void AddRelatedCollection(string name, IEntityCollection2 collection)
        {
            related[name] = collection;
        }

        public IEntityCollection2 GetRelatedCollection(string name)
        {
            IEntityCollection2 c;
            return related.TryGetValue(name, out c) ? c : null;
        }

        public object GetCurrentFieldValue(string name)
        {
            IEntityField2 f = fields[name];
            if (f.CurrentValue != null) return f.CurrentValue;
            return f.DataType.IsValueType && Nullable.GetUnderlyingType(f.DataType) == null ? Activator.CreateInstance(f.DataType) : null;
        }

        /// <summary>Sets a field; a value equal to the current one changes nothing, any other marks the field and the entity changed.</summary>
        public bool SetNewFieldValue(string name, object value)
        {
            IEntityField2 f = fields[name];
            object stored = EntityField2.ToStored(value, f.DataType);
            if (Equals(stored, f.CurrentValue)) return false;
            f.CurrentValue = stored;
            f.IsChanged = true;
            IsDirty = true;
            return true;
        }

        /// <summary>After a fetch or a save the entity matches its row.</summary>
        internal void MarkFetched()
        {
            IsNew = false;
            IsDirty = false;
            foreach (IEntityField2 f in fields) f.IsChanged = false;
        }
    }

    public interface IEntityCollection2 : IEnumerable
    {
        int Count { get; }
        IEntity2 CreateEntity();
        void AddEntity(IEntity2 entity);
        void Clear();
    }

    /// <summary>Base of the generated entity collections (HelperClasses.EntityCollection).</summary>
    public class EntityCollectionBase2<TEntity> : List<TEntity>, IEntityCollection2 where TEntity : EntityBase2, new()
    {
        public IEntity2 CreateEntity() { return new TEntity(); }
        public void AddEntity(IEntity2 entity) { Add((TEntity)entity); }

        /// <summary>The indexes of the entities in memory that match the predicate.</summary>
        public List<int> FindMatches(IPredicate filter)
        {
            List<int> found = new List<int>();
            for (int i = 0; i < Count; i++) if (filter.Evaluate(this[i])) found.Add(i);
            return found;
        }
    }

    public enum ComparisonOperator { Equal, NotEqual }

    public interface IPredicate
    {
        bool Evaluate(IEntity2 entity);
        string ToSql(Func<IEntityField2, string> column, List<object> parameters);
    }

    public class FieldCompareValuePredicate : IPredicate
    {
        public FieldCompareValuePredicate(IEntityField2 field, ComparisonOperator op, object value)
        {
            Field = field; Operator = op; Value = EntityField2.ToStored(value, field.DataType);
        }

        public IEntityField2 Field { get; private set; }
        public ComparisonOperator Operator { get; private set; }
        public object Value { get; private set; }

        public bool Evaluate(IEntity2 entity)
        {
            object current = entity.Fields[Field.Name].CurrentValue;
            bool equal = Equals(current, Value);
            return Operator == ComparisonOperator.NotEqual ? !equal : equal;
        }

        public string ToSql(Func<IEntityField2, string> column, List<object> parameters)
        {
            if (Value == null) return column(Field) + (Operator == ComparisonOperator.NotEqual ? " IS NOT NULL" : " IS NULL");
            parameters.Add(Value);
            return column(Field) + (Operator == ComparisonOperator.NotEqual ? " <> " : " = ") + "@p" + (parameters.Count - 1);
        }
    }

    public enum PredicateExpressionOperator { And, Or }

    /// <summary>Predicates joined with AND (Add) or OR (AddWithOr), left to right.</summary>
    public class PredicateExpression : IPredicate
    {
        private readonly List<KeyValuePair<PredicateExpressionOperator, IPredicate>> parts = new List<KeyValuePair<PredicateExpressionOperator, IPredicate>>();

        public PredicateExpression() { }
        public PredicateExpression(IPredicate predicate) { Add(predicate); }

        public int Count { get { return parts.Count; } }

        public PredicateExpression Add(IPredicate predicate)
        {
            parts.Add(new KeyValuePair<PredicateExpressionOperator, IPredicate>(PredicateExpressionOperator.And, predicate));
            return this;
        }

        public PredicateExpression AddWithOr(IPredicate predicate)
        {
            parts.Add(new KeyValuePair<PredicateExpressionOperator, IPredicate>(PredicateExpressionOperator.Or, predicate));
            return this;
        }

        public bool Evaluate(IEntity2 entity)
        {
            bool result = true;
            for (int i = 0; i < parts.Count; i++)
            {
                bool value = parts[i].Value.Evaluate(entity);
                result = i == 0 ? value : parts[i].Key == PredicateExpressionOperator.Or ? result || value : result && value;
            }
            return result;
        }

        public string ToSql(Func<IEntityField2, string> column, List<object> parameters)
        {
            if (parts.Count == 0) return "1=1";
            StringBuilder sql = new StringBuilder("(");
            for (int i = 0; i < parts.Count; i++)
            {
                if (i > 0) sql.Append(parts[i].Key == PredicateExpressionOperator.Or ? " OR " : " AND ");
                sql.Append(parts[i].Value.ToSql(column, parameters));
            }
            return sql.Append(")").ToString();
        }
    }

    public interface IRelationPredicateBucket
    {
        IPredicateExpression PredicateExpression { get; }
    }

    public interface IPredicateExpression : IPredicate { }

    public class RelationPredicateBucket : IRelationPredicateBucket
    {
        private readonly BucketExpression expression = new BucketExpression();

        public RelationPredicateBucket() { }
        public RelationPredicateBucket(IPredicate filter) { expression.Add(filter); }

        IPredicateExpression IRelationPredicateBucket.PredicateExpression { get { return expression; } }
        public BucketExpression PredicateExpression { get { return expression; } }

        public class BucketExpression : ORMSupportClasses.PredicateExpression, IPredicateExpression { }
    }

    public enum SortOperator { Ascending, Descending }

    public class SortClause
    {
        public SortClause(IEntityField2 fieldToSortCore, IFieldPersistenceInfo persistenceInfo, SortOperator sortOperatorToUse)
        {
            FieldToSortCore = fieldToSortCore; PersistenceInfo = persistenceInfo; SortOperatorToUse = sortOperatorToUse;
        }

        public IEntityField2 FieldToSortCore { get; private set; }
        public IFieldPersistenceInfo PersistenceInfo { get; private set; }
        public SortOperator SortOperatorToUse { get; private set; }
    }

    public interface ISortExpression : IEnumerable { }

    public class SortExpression : List<SortClause>, ISortExpression
    {
        public SortExpression() { }
        public SortExpression(SortClause clause) { Add(clause); }
    }

    /// <summary>A related collection fetched with its parents: the children whose field matches the parent's field.</summary>
    public interface IPrefetchPathElement2
    {
        string PropertyName { get; }
        IEntityCollection2 CreateCollection();
        string ParentFieldName { get; }
        string ChildFieldName { get; }
    }

    public class PrefetchPathElement2 : IPrefetchPathElement2
    {
        private readonly Func<IEntityCollection2> factory;

        public PrefetchPathElement2(string propertyName, Func<IEntityCollection2> collectionFactory, string parentFieldName, string childFieldName)
        {
            PropertyName = propertyName; factory = collectionFactory; ParentFieldName = parentFieldName; ChildFieldName = childFieldName;
        }

        public string PropertyName { get; private set; }
        public string ParentFieldName { get; private set; }
        public string ChildFieldName { get; private set; }
        public IEntityCollection2 CreateCollection() { return factory(); }
    }

    public interface IPrefetchPath2 : IEnumerable { }

    public class PrefetchPath2 : List<IPrefetchPathElement2>, IPrefetchPath2
    {
        public PrefetchPath2(int entityType) { EntityType = entityType; }
        public int EntityType { get; private set; }
    }

    public interface IFieldPersistenceInfo
    {
        string SourceSchemaName { get; }
        string SourceObjectName { get; }
        string SourceColumnName { get; }
        bool SourceColumnIsNullable { get; }
        int SourceColumnDbType { get; }
        int SourceColumnMaxLength { get; }
        byte SourceColumnScale { get; }
        byte SourceColumnPrecision { get; }
        bool IsIdentity { get; }
        string IdentityValueSequenceName { get; }
        TypeConverter TypeConverterToUse { get; }
        Type ActualDotNetType { get; }
    }

    public class FieldPersistenceInfo : IFieldPersistenceInfo
    {
        public FieldPersistenceInfo(string sourceSchemaName, string sourceObjectName, string sourceColumnName, bool isSourceColumnNullable,
            int sourceColumnDbType, int sourceColumnMaxLength, byte sourceColumnScale, byte sourceColumnPrecision, bool isIdentity,
            string identityValueSequenceName, TypeConverter typeConverterToUse, Type actualDotNetType)
        {
            SourceSchemaName = sourceSchemaName; SourceObjectName = sourceObjectName; SourceColumnName = sourceColumnName;
            SourceColumnIsNullable = isSourceColumnNullable; SourceColumnDbType = sourceColumnDbType; SourceColumnMaxLength = sourceColumnMaxLength;
            SourceColumnScale = sourceColumnScale; SourceColumnPrecision = sourceColumnPrecision; IsIdentity = isIdentity;
            IdentityValueSequenceName = identityValueSequenceName; TypeConverterToUse = typeConverterToUse; ActualDotNetType = actualDotNetType;
        }

        public string SourceSchemaName { get; private set; }
        public string SourceObjectName { get; private set; }
        public string SourceColumnName { get; private set; }
        public bool SourceColumnIsNullable { get; private set; }
        public int SourceColumnDbType { get; private set; }
        public int SourceColumnMaxLength { get; private set; }
        public byte SourceColumnScale { get; private set; }
        public byte SourceColumnPrecision { get; private set; }
        public bool IsIdentity { get; private set; }
        public string IdentityValueSequenceName { get; private set; }
        public TypeConverter TypeConverterToUse { get; private set; }
        public Type ActualDotNetType { get; private set; }
    }

    public enum SchemaNameUsage { Default }

    public enum CatalogNameUsage { Clear }

    /// <summary>Schema names of the generated code mapped to the names of this database ("" or none: no schema).</summary>
    public class SchemaNameOverwriteHashtable : Hashtable
    {
        public SchemaNameOverwriteHashtable(SchemaNameUsage usage) { Usage = usage; }
        public SchemaNameUsage Usage { get; private set; }
    }

    public class CatalogNameOverwriteHashtable : Hashtable
    {
        public CatalogNameOverwriteHashtable(CatalogNameUsage usage) { Usage = usage; }
        public CatalogNameUsage Usage { get; private set; }
    }

    /// <summary>
    /// The adapter: runs fetches, saves and deletes of entities as SQL on MariaDB. The generated
    /// DataAccessAdapter tells it, per field, the table and column (GetFieldPersistenceInfo(s)).
    /// </summary>
    public abstract class DataAccessAdapterBase : IDisposable
    {
        private readonly string connectionString;
        private readonly bool keepConnectionOpen;
        private readonly SchemaNameOverwriteHashtable schemaOverwrites;
        private MySqlConnection connection;

        protected DataAccessAdapterBase(string connectionString, bool keepConnectionOpen, CatalogNameOverwriteHashtable catalogNameOverwrites, SchemaNameOverwriteHashtable schemaNameOverwrites)
        {
            this.connectionString = connectionString;
            this.keepConnectionOpen = keepConnectionOpen;
            schemaOverwrites = schemaNameOverwrites;
        }

        protected abstract IFieldPersistenceInfo GetFieldPersistenceInfo(IEntityField2 field);
        protected abstract IFieldPersistenceInfo[] GetFieldPersistenceInfos(IEntity2 entity);
        protected abstract IFieldPersistenceInfo[] GetFieldPersistenceInfos(string entityName);

        private MySqlConnection Open()
        {
            if (connection == null) connection = new MySqlConnection(connectionString);
            if (connection.State != ConnectionState.Open) connection.Open();
            return connection;
        }

        private void Release()
        {
            if (!keepConnectionOpen && connection != null) connection.Close();
        }

        public void Dispose()
        {
            if (connection != null) connection.Dispose();
            connection = null;
        }

        private static string Quote(string name) { return "`" + name.Replace("`", "``") + "`"; }

        private string Table(IFieldPersistenceInfo info)
        {
            string schema = info.SourceSchemaName ?? "";
            if (schemaOverwrites != null && schemaOverwrites.ContainsKey(schema)) schema = (string)schemaOverwrites[schema] ?? "";
            return (schema == "" ? "" : Quote(schema) + ".") + Quote(info.SourceObjectName);
        }

        private string Column(IEntityField2 field)
        {
            return Quote(GetFieldPersistenceInfo(field).SourceColumnName);
        }

        private MySqlCommand Command(string sql, List<object> parameters)
        {
            MySqlCommand cmd = new MySqlCommand(sql, Open());
            for (int i = 0; i < parameters.Count; i++) cmd.Parameters.AddWithValue("@p" + i, parameters[i] ?? DBNull.Value);
            return cmd;
        }

        private string PrimaryKeyFilter(IEntity2 entity, List<object> parameters)
        {
            List<string> parts = new List<string>();
            foreach (IEntityField2 f in entity.Fields)
                if (f.IsPrimaryKey) parts.Add(new FieldCompareValuePredicate(f, ComparisonOperator.Equal, f.CurrentValue).ToSql(Column, parameters));
            return string.Join(" AND ", parts.ToArray());
        }

        private void Fill(IEntity2 entity, IDataRecord record)
        {
            for (int i = 0; i < entity.Fields.Count; i++)
            {
                IEntityField2 f = entity.Fields[i];
                f.CurrentValue = EntityField2.ToStored(record.GetValue(i), f.DataType);
            }
            ((EntityBase2)entity).MarkFetched();
        }

        private string SelectList(IEntity2 entity, out IFieldPersistenceInfo[] infos)
        {
            infos = GetFieldPersistenceInfos(entity);
            List<string> columns = new List<string>();
            foreach (IFieldPersistenceInfo info in infos) columns.Add(Quote(info.SourceColumnName));
            return "SELECT " + string.Join(", ", columns.ToArray()) + " FROM " + Table(infos[0]);
        }

        /// <summary>Fills the entity from its row, found by its primary key; false (and the entity unchanged) when there is none.</summary>
        public bool FetchEntity(IEntity2 entityToFetch)
        {
            try
            {
                IFieldPersistenceInfo[] infos;
                List<object> parameters = new List<object>();
                string sql = SelectList(entityToFetch, out infos) + " WHERE " + PrimaryKeyFilter(entityToFetch, parameters);
                using (MySqlDataReader r = Command(sql, parameters).ExecuteReader())
                {
                    if (!r.Read()) return false;
                    Fill(entityToFetch, r);
                    return true;
                }
            }
            finally { Release(); }
        }

        public void FetchEntityCollection(IEntityCollection2 collectionToFill, IRelationPredicateBucket filterBucket)
        {
            FetchEntityCollection(collectionToFill, filterBucket, 0, null, null);
        }

        public void FetchEntityCollection(IEntityCollection2 collectionToFill, IRelationPredicateBucket filterBucket, IPrefetchPath2 prefetchPath)
        {
            FetchEntityCollection(collectionToFill, filterBucket, 0, null, prefetchPath);
        }

        public void FetchEntityCollection(IEntityCollection2 collectionToFill, IRelationPredicateBucket filterBucket, int maxNumberOfItemsToReturn, ISortExpression sortClauses)
        {
            FetchEntityCollection(collectionToFill, filterBucket, maxNumberOfItemsToReturn, sortClauses, null);
        }

        /// <summary>Adds the rows matching the filter to the collection, sorted, at most maxNumberOfItemsToReturn (0: all), with the prefetched related rows.</summary>
        public void FetchEntityCollection(IEntityCollection2 collectionToFill, IRelationPredicateBucket filterBucket, int maxNumberOfItemsToReturn, ISortExpression sortClauses, IPrefetchPath2 prefetchPath)
        {
            try
            {
                IFieldPersistenceInfo[] infos;
                List<object> parameters = new List<object>();
                StringBuilder sql = new StringBuilder(SelectList(collectionToFill.CreateEntity(), out infos));
                if (filterBucket != null && ((PredicateExpression)filterBucket.PredicateExpression).Count > 0)
                    sql.Append(" WHERE ").Append(filterBucket.PredicateExpression.ToSql(Column, parameters));
                if (sortClauses != null)
                {
                    List<string> order = new List<string>();
                    foreach (SortClause s in sortClauses) order.Add(Column(s.FieldToSortCore) + (s.SortOperatorToUse == SortOperator.Descending ? " DESC" : " ASC"));
                    if (order.Count > 0) sql.Append(" ORDER BY ").Append(string.Join(", ", order.ToArray()));
                }
                if (maxNumberOfItemsToReturn > 0) sql.Append(" LIMIT ").Append(maxNumberOfItemsToReturn);
                List<IEntity2> fetched = new List<IEntity2>();
                using (MySqlDataReader r = Command(sql.ToString(), parameters).ExecuteReader())
                    while (r.Read())
                    {
                        IEntity2 e = collectionToFill.CreateEntity();
                        Fill(e, r);
                        fetched.Add(e);
                    }
                foreach (IEntity2 e in fetched) collectionToFill.AddEntity(e);
                if (prefetchPath != null && fetched.Count > 0)
                    foreach (IPrefetchPathElement2 element in prefetchPath) Prefetch(fetched, element);
            }
            finally { Release(); }
        }

        private void Prefetch(List<IEntity2> parents, IPrefetchPathElement2 element)
        {
            IEntityCollection2 children = element.CreateCollection();
            IEntity2 sample = children.CreateEntity();
            PredicateExpression anyParent = new PredicateExpression();
            foreach (IEntity2 parent in parents)
                anyParent.AddWithOr(new FieldCompareValuePredicate(sample.Fields[element.ChildFieldName], ComparisonOperator.Equal, parent.Fields[element.ParentFieldName].CurrentValue));
            RelationPredicateBucket bucket = new RelationPredicateBucket(anyParent);
            FetchEntityCollection(children, bucket, 0, null, null);
            foreach (IEntity2 parent in parents)
            {
                IEntityCollection2 target = parent.GetRelatedCollection(element.PropertyName);
                if (target == null) continue;
                target.Clear();
                foreach (IEntity2 child in children)
                    if (Equals(child.Fields[element.ChildFieldName].CurrentValue, parent.Fields[element.ParentFieldName].CurrentValue)) target.AddEntity(child);
            }
        }

        public bool SaveEntity(IEntity2 entityToSave)
        {
            return SaveEntity(entityToSave, false);
        }

        /// <summary>Inserts a new entity (its identity value read back) or updates the changed fields of a fetched one.</summary>
        public bool SaveEntity(IEntity2 entityToSave, bool refetchAfterSave)
        {
            try
            {
                IFieldPersistenceInfo[] infos = GetFieldPersistenceInfos(entityToSave);
                List<object> parameters = new List<object>();
                if (entityToSave.IsNew)
                {
                    List<string> columns = new List<string>(), values = new List<string>();
                    IEntityField2 identity = null;
                    for (int i = 0; i < infos.Length; i++)
                    {
                        IEntityField2 f = entityToSave.Fields[i];
                        if (infos[i].IsIdentity) { identity = f; continue; }
                        if (!f.IsChanged) continue;
                        columns.Add(Quote(infos[i].SourceColumnName));
                        parameters.Add(f.CurrentValue);
                        values.Add("@p" + (parameters.Count - 1));
                    }
                    MySqlCommand cmd = Command("INSERT INTO " + Table(infos[0]) + " (" + string.Join(", ", columns.ToArray()) + ") VALUES (" + string.Join(", ", values.ToArray()) + ")", parameters);
                    cmd.ExecuteNonQuery();
                    if (identity != null) identity.CurrentValue = EntityField2.ToStored(cmd.LastInsertedId, identity.DataType);
                }
                else if (entityToSave.IsDirty)
                {
                    List<string> sets = new List<string>();
                    for (int i = 0; i < infos.Length; i++)
                    {
                        IEntityField2 f = entityToSave.Fields[i];
                        if (!f.IsChanged || f.IsPrimaryKey) continue;
                        parameters.Add(f.CurrentValue);
                        sets.Add(Quote(infos[i].SourceColumnName) + " = @p" + (parameters.Count - 1));
                    }
                    if (sets.Count > 0)
                        Command("UPDATE " + Table(infos[0]) + " SET " + string.Join(", ", sets.ToArray()) + " WHERE " + PrimaryKeyFilter(entityToSave, parameters), parameters).ExecuteNonQuery();
                }
                else return true;
                ((EntityBase2)entityToSave).MarkFetched();
                if (refetchAfterSave) FetchEntity(entityToSave);
                return true;
            }
            finally { Release(); }
        }

        public int SaveEntityCollection(IEntityCollection2 collectionToSave)
        {
            int saved = 0;
            foreach (IEntity2 e in collectionToSave)
                if (e.IsNew || e.IsDirty) { SaveEntity(e); saved++; }
            return saved;
        }

        public bool DeleteEntity(IEntity2 entityToDelete)
        {
            try
            {
                IFieldPersistenceInfo[] infos = GetFieldPersistenceInfos(entityToDelete);
                List<object> parameters = new List<object>();
                return Command("DELETE FROM " + Table(infos[0]) + " WHERE " + PrimaryKeyFilter(entityToDelete, parameters), parameters).ExecuteNonQuery() > 0;
            }
            finally { Release(); }
        }

        /// <summary>Deletes the rows of the entity that match the filter, without fetching them.</summary>
        public int DeleteEntitiesDirectly(string entityName, IRelationPredicateBucket filterBucket)
        {
            try
            {
                IFieldPersistenceInfo[] infos = GetFieldPersistenceInfos(entityName);
                List<object> parameters = new List<object>();
                string where = filterBucket == null ? "1=1" : filterBucket.PredicateExpression.ToSql(Column, parameters);
                return Command("DELETE FROM " + Table(infos[0]) + " WHERE " + where, parameters).ExecuteNonQuery();
            }
            finally { Release(); }
        }

        /// <summary>Calls a stored procedure with the parameters in their order and fills the data set with its results.</summary>
        public virtual bool CallRetrievalStoredProcedure(string storedProcedureToCall, SqlParameter[] parameters, DataSet dataSetToFill)
        {
            try
            {
                using (MySqlDataReader r = Procedure(storedProcedureToCall, parameters).ExecuteReader())
                    do
                    {
                        DataTable t = new DataTable();
                        t.Load(r);
                        dataSetToFill.Tables.Add(t);
                    } while (!r.IsClosed && r.NextResult());
                return true;
            }
            finally { Release(); }
        }

        public virtual bool CallRetrievalStoredProcedure(string storedProcedureToCall, SqlParameter[] parameters, DataTable tableToFill)
        {
            try
            {
                using (MySqlDataReader r = Procedure(storedProcedureToCall, parameters).ExecuteReader()) tableToFill.Load(r);
                return true;
            }
            finally { Release(); }
        }

        public virtual int CallActionStoredProcedure(string storedProcedureToCall, SqlParameter[] parameters)
        {
            try { return Procedure(storedProcedureToCall, parameters).ExecuteNonQuery(); }
            finally { Release(); }
        }

        private MySqlCommand Procedure(string name, SqlParameter[] parameters)
        {
            List<object> values = new List<object>();
            List<string> marks = new List<string>();
            foreach (SqlParameter p in parameters ?? new SqlParameter[0]) { values.Add(p.Value); marks.Add("@p" + (values.Count - 1)); }
            return Command("CALL " + name + "(" + string.Join(", ", marks.ToArray()) + ")", values);
        }
    }
}
