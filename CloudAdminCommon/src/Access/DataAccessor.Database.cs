using System;
using System.Collections.Generic;
using CloudAdminCommon.Config;
using CloudAdminDataAccess;

namespace CloudAdminCommon.Access
{
    /// <summary>Database environments: their data lies in the database their connection string names.</summary>
    public static partial class DataAccessor
    {
        /// <summary>
        /// The current environment is a database one (choosing it leaves no data file), worked on
        /// online; offline its copy is a file.
        /// </summary>
        private static bool DatabaseEnvironment
        {
            get
            {
                if (Offline || EnvironmentFile != null)
                    return false;
                EnvironmentData environment = EnvironmentAccessor.CurrentEnvironment;
                return environment != null && environment.EnvironmentType == EnvironmentTypes.Database;
            }
        }

        /// <summary>
        /// Works on the database of the current environment's connection string; an empty database
        /// gets the schema. A server that cannot be reached is reported by CheckDataSourceAndVersion
        /// (DBNotAvailable), where the login expects it.
        /// </summary>
        private static bool InitializeDatabase()
        {
            DatabaseDataAccessor store = new DatabaseDataAccessor(EnvironmentAccessor.CurrentEnvironment.ConnectionString);
            Exception ex = null;
            WrongPwd = false;
            m_DataAccessor = store;
            m_Cache.ClearCache();
            AssignedGroups = store.CheckDataSourceAvailable(ref ex) ? store.GetAssignedGroups() : new List<Guid>();
            return true;
        }
    }
}
