// Stand-in for DNN's data layer: configuration (connection string, owner, qualifier, providers)
// and the host's own access to its MariaDB tables.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Web;
using System.Xml;
using MySqlConnector;

namespace DotNetNuke.Common.Utilities
{
    public class Config
    {
        public static string GetConnectionString()
        {
            return ConfigurationManager.ConnectionStrings["SiteSqlServer"].ConnectionString;
        }

        public static string GetDataBaseOwner()
        {
            string owner = DotNetNuke.Framework.Providers.ProviderConfiguration.GetProviderConfiguration("data").DefaultProviderObject.Attributes["databaseOwner"] ?? "";
            return owner != "" && !owner.EndsWith(".") ? owner + "." : owner;
        }

        public static string GetObjectQualifer()
        {
            string qualifier = DotNetNuke.Framework.Providers.ProviderConfiguration.GetProviderConfiguration("data").DefaultProviderObject.Attributes["objectQualifier"] ?? "";
            return qualifier != "" && !qualifier.EndsWith("_") ? qualifier + "_" : qualifier;
        }
    }
}

namespace DotNetNuke.Framework.Providers
{
    public class Provider
    {
        public string Name;
        public string Type;
        public System.Collections.Specialized.NameValueCollection Attributes = new System.Collections.Specialized.NameValueCollection();
    }

    /// <summary>The dotnetnuke/&lt;type&gt; provider sections of web.config.</summary>
    public class ProviderConfiguration
    {
        public string DefaultProviderName;
        public Hashtable Providers = new Hashtable();

        /// <summary>The name of the default provider (its entry in Providers), as in DNN.</summary>
        public string DefaultProvider { get { return DefaultProviderName; } }
        public Provider DefaultProviderObject { get { return (Provider)Providers[DefaultProviderName]; } }

        public static ProviderConfiguration GetProviderConfiguration(string providerType)
        {
            ProviderConfiguration config = (ProviderConfiguration)HttpRuntime.Cache["ProviderConfiguration_" + providerType];
            if (config != null) return config;
            config = new ProviderConfiguration();
            XmlDocument doc = new XmlDocument();
            doc.Load(System.IO.Path.Combine(HttpRuntime.AppDomainAppPath, "web.config"));
            XmlElement section = (XmlElement)doc.SelectSingleNode("/configuration/dotnetnuke/" + providerType);
            config.DefaultProviderName = section.GetAttribute("defaultProvider");
            foreach (XmlElement add in section.SelectNodes("providers/add"))
            {
                Provider p = new Provider { Name = add.GetAttribute("name"), Type = add.GetAttribute("type") };
                foreach (XmlAttribute a in add.Attributes) p.Attributes[a.Name] = a.Value;
                config.Providers[p.Name] = p;
            }
            HttpRuntime.Cache["ProviderConfiguration_" + providerType] = config;
            return config;
        }
    }
}

namespace DotNetNuke.Data
{
    /// <summary>The host's own SQL on its tables: values are passed as positional parameters.</summary>
    public static class Db
    {
        public static MySqlConnection Open()
        {
            MySqlConnection c = new MySqlConnection(DotNetNuke.Common.Utilities.Config.GetConnectionString());
            c.Open();
            return c;
        }

        private static MySqlCommand Command(MySqlConnection c, string sql, object[] values)
        {
            MySqlCommand cmd = new MySqlCommand(sql.Replace("{q}", DotNetNuke.Common.Utilities.Config.GetDataBaseOwner() + DotNetNuke.Common.Utilities.Config.GetObjectQualifer()), c);
            foreach (object v in values) cmd.Parameters.Add(new MySqlParameter { Value = v ?? DBNull.Value });
            return cmd;
        }

        public static DataTable Table(string sql, params object[] values)
        {
            using (MySqlConnection c = Open())
            using (MySqlDataReader r = Command(c, sql, values).ExecuteReader())
            {
                DataTable t = new DataTable();
                t.Load(r);
                return t;
            }
        }

        public static IDataReader Reader(string sql, params object[] values)
        {
            return Command(Open(), sql, values).ExecuteReader(CommandBehavior.CloseConnection);
        }

        public static int Execute(string sql, params object[] values)
        {
            using (MySqlConnection c = Open()) return Command(c, sql, values).ExecuteNonQuery();
        }

        public static object Scalar(string sql, params object[] values)
        {
            using (MySqlConnection c = Open())
            {
                object o = Command(c, sql, values).ExecuteScalar();
                return o == DBNull.Value ? null : o;
            }
        }

        /// <summary>Inserts a row and returns its new id.</summary>
        public static int Insert(string sql, params object[] values)
        {
            using (MySqlConnection c = Open())
            {
                MySqlCommand cmd = Command(c, sql, values);
                cmd.ExecuteNonQuery();
                return (int)cmd.LastInsertedId;
            }
        }
    }

    /// <summary>DNN's data provider, as far as the parts call it.</summary>
    public class DataProvider
    {
        private static readonly DataProvider instance = new DataProvider();

        public static DataProvider Instance() { return instance; }

        /// <summary>Runs SQL text with DNN's tokens replaced (SQL Server's constructs made MariaDB's); null when it fails.</summary>
        public virtual IDataReader ExecuteSQL(string sql)
        {
            sql = sql.Replace("{databaseOwner}", DotNetNuke.Common.Utilities.Config.GetDataBaseOwner()).Replace("{objectQualifier}", DotNetNuke.Common.Utilities.Config.GetObjectQualifer());
            try { return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(DotNetNuke.Common.Utilities.Config.GetConnectionString(), CommandType.Text, sql); }
            catch (MySqlException ex) { DotNetNuke.Services.Exceptions.Exceptions.LogException(ex); return null; }
        }

        /// <summary>Calls one of the host's procedures with the values in order.</summary>
        public virtual IDataReader ExecuteReader(string procedureName, params object[] commandParameters)
        {
            return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(DotNetNuke.Common.Utilities.Config.GetConnectionString(),
                DotNetNuke.Common.Utilities.Config.GetDataBaseOwner() + DotNetNuke.Common.Utilities.Config.GetObjectQualifer() + procedureName, commandParameters);
        }

        /// <summary>The portal (column PortalID) that answers to an alias: the stand-in's aliases are the addresses it is asked at.</summary>
        public virtual IDataReader GetPortalByAlias(string portalAlias)
        {
            // Unlike DNN, which looks the alias up in its PortalAlias table, this stub only
            // compares the given alias with the current request address: an alias equal to it
            // yields the lowest PortalID, and any other alias yields an empty reader.
            return Db.Reader("SELECT PortalID FROM {q}Portals WHERE ? = ? ORDER BY PortalID LIMIT 1", portalAlias ?? "", DotNetNuke.Entities.Portals.PortalAliasController.CurrentAlias);
        }

        /// <summary>The portal's instances of a module definition, as ModuleInfo rows.</summary>
        public virtual IDataReader GetModuleByDefinition(int portalId, string friendlyName)
        {
            return Db.Reader("SELECT tm.TabModuleID, tm.TabID, m.ModuleID, m.PortalID, m.ModuleDefID, md.DesktopModuleID, tm.ModuleTitle, tm.PaneName, tm.ModuleOrder, (tm.IsDeleted OR m.IsDeleted) AS IsDeleted " +
                "FROM {q}TabModules tm JOIN {q}Modules m ON m.ModuleID = tm.ModuleID JOIN {q}ModuleDefinitions md ON md.ModuleDefID = m.ModuleDefID WHERE m.PortalID = ? AND md.FriendlyName = ? ORDER BY tm.TabModuleID",
                portalId, friendlyName);
        }

        public virtual void DeleteSearchItems(int moduleId)
        {
            Db.Execute("DELETE FROM {q}SearchItem WHERE ModuleId = ?", moduleId);
        }

        /// <summary>Runs a script of statements separated by GO lines, with DNN's tokens replaced.</summary>
        public virtual string ExecuteScript(string script)
        {
            string errors = "";
            script = script.Replace("{databaseOwner}", DotNetNuke.Common.Utilities.Config.GetDataBaseOwner()).Replace("{objectQualifier}", DotNetNuke.Common.Utilities.Config.GetObjectQualifer());
            using (MySqlConnection c = Db.Open())
                foreach (string statement in System.Text.RegularExpressions.Regex.Split(script, @"^\s*GO\s*$", System.Text.RegularExpressions.RegexOptions.Multiline | System.Text.RegularExpressions.RegexOptions.IgnoreCase))
                {
                    if (statement.Trim() == "") continue;
                    try { new MySqlCommand(statement, c).ExecuteNonQuery(); }
                    catch (Exception ex) { errors += ex.Message + "\r\n" + statement + "\r\n"; }
                }
            return errors;
        }
    }
}

namespace DotNetNuke.Framework
{
    public class Reflection
    {
        /// <summary>
        /// Creates the provider of a type chosen in web.config: the class named by the namespace and the
        /// default provider's name (for example DalveTo.MiveVio.SqlDataProvider), looked up in the site's assemblies.
        /// </summary>
        public static object CreateObject(string providerType, string objectNamespace, string objectAssemblyName)
        {
            DotNetNuke.Framework.Providers.Provider provider = DotNetNuke.Framework.Providers.ProviderConfiguration.GetProviderConfiguration(providerType).DefaultProviderObject;
            string typeName = objectNamespace + "." + provider.Name;
            Type type = objectAssemblyName != "" ? Type.GetType(typeName + ", " + objectAssemblyName, false) : null;
            if (type == null) type = System.Web.Compilation.BuildManager.GetType(typeName, true, true);
            return Activator.CreateInstance(type);
        }

        /// <summary>An instance of the type named (looked up in the site's assemblies).</summary>
        public static object CreateObject(string typeName, string cacheKey, bool useCache)
        {
            // cacheKey and useCache are ignored in this stub, so the type is resolved through
            // BuildManager on every call; DNN keeps the resolved type in its cache under cacheKey
            // when useCache is set.
            return CreateObject(typeName, cacheKey);
        }

        public static object CreateObject(string typeName, string cacheKey)
        {
            return Activator.CreateInstance(System.Web.Compilation.BuildManager.GetType(typeName, true, true));
        }
    }
}
