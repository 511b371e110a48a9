/*
 * Stores each module's LiveTabs settings as one XML string in the Data column of the row whose
 * modID is the module id. GetModule reads that string and deserializes it into a LiveTabs object.
 * WriteModule either serializes an object or takes XML that is already built, then inserts a row
 * or updates the existing one. The constructor reads the database owner and object qualifier once,
 * and every query puts them in front of the table name; all values are passed as SQL parameters.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Text;
using System.Xml.Serialization;

using DotNetNuke.Framework;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Entities.Users;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Common.Utilities;
using Microsoft.ApplicationBlocks.Data;

namespace Tormelio.DNN.Modules.LiveTabs
{
    public class DataAccess
    {
        private string ConnectionString;
        private string dboq;

        public DataAccess()
        {
            // Prefix placed in front of the table name in each query, built from the owner and
            // qualifier in the DotNetNuke configuration.
            dboq = Config.GetDataBaseOwner() + Config.GetObjectQualifer();
            ConnectionString = Config.GetConnectionString();
        }

        public LiveTabs GetModule(int ModuleId)
        {
            try
            {
                string ModuleData = GetLiveTabsByModuleId(ModuleId);
                if (!string.IsNullOrEmpty(ModuleData))
                {
                    // Construct our serializer
                    XmlSerializer serializer = new XmlSerializer(new LiveTabs().GetType());

                    // Deserialize the livetabs into an object
                    StringReader stream = new StringReader(ModuleData);
                    object deserialized = serializer.Deserialize(stream);
                    LiveTabs liveTabs = (LiveTabs)deserialized;
                    return liveTabs;
                    
                }
                else
                    return new LiveTabs();
            }
            catch (Exception exc)
            {
                // Any failure is logged and replaced by default settings, so callers never receive
                // null. This covers both a failed query and stored XML that no longer fits the
                // LiveTabs shape.
                Exceptions.LogException(exc);
                return new LiveTabs();
            }

        }

        /// <summary>
        /// Returns the stored XML unchanged. The result is null when the module has no row, and an
        /// empty string when its Data is NULL.
        /// </summary>
        public string GetModuleSerialized(int ModuleId)
        {
            return GetLiveTabsByModuleId(ModuleId);
        }

        public void WriteModule(int ModuleId, LiveTabs livetabs)
        {
            // Construct our serializer
            XmlSerializer serializer = new XmlSerializer(livetabs.GetType());

            // Serialize the livetabs to an output stream
            StringBuilder stream = new StringBuilder();
            StringWriter writer = new StringWriter(stream);
            serializer.Serialize(writer, livetabs);

            // Update or Insert livetabs with the serialized output
            string ModuleData = GetLiveTabsByModuleId(ModuleId);
            // A missing row and an empty stored value both lead to an insert. Any other stored
            // value is overwritten by an update.
            if (string.IsNullOrEmpty(ModuleData))
                InsertLiveTabsByModuleId(ModuleId, stream.ToString());
            else
                UpdateLiveTabsByModuleId(ModuleId, stream.ToString());
        }

        public void WriteModule(int ModuleId, string SerializedData)
        {
            // Update or Insert livetabs with the serialized output
            string ModuleData = GetLiveTabsByModuleId(ModuleId);
            if (string.IsNullOrEmpty(ModuleData))
                InsertLiveTabsByModuleId(ModuleId, SerializedData);
            else
                UpdateLiveTabsByModuleId(ModuleId, SerializedData);
        }

        private string GetLiveTabsByModuleId(int ModuleId)
        {
            string query = "SELECT Data FROM " + dboq + "LiveTabs WHERE modID = @ModuleId";
            DataTable dt = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, query, new SqlParameter("@ModuleId", ModuleId)).Tables[0];
            // A database NULL arrives as DBNull, which is not null, so ToString gives an empty
            // string; callers test with IsNullOrEmpty, so both count as no data. Only the first
            // returned row is read.
            if(dt.Rows.Count>0 && dt.Rows[0]["Data"]!=null)
                return dt.Rows[0]["Data"].ToString();
            else
                return null;
        }

        private int UpdateLiveTabsByModuleId(int ModuleId, string ModuleData)
        {
            string query = "UPDATE " + dboq + "LiveTabs SET Data = @Data WHERE modID = @ModuleId";

            // Returns the number of rows changed, which is zero when no row has this modID.
            return (int)SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.Text, query, new SqlParameter("@Data", ModuleData), new SqlParameter("@ModuleId", ModuleId));

        }

        private void InsertLiveTabsByModuleId(int ModuleId, string ModuleData)
        {
            string query = "INSERT INTO " + dboq + "LiveTabs (modID,Data) VALUES (@ModuleId,@Data)";

            // The insert runs through ExecuteScalar and its result is discarded.
            SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, query, new SqlParameter("@ModuleId", ModuleId), new SqlParameter("@Data", ModuleData));
        }


    }
}
