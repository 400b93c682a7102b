/*
 * Defines the names used to read and write the setup settings. ConfigurationData holds one public
 * string per setting. ConfigurationConstant gives the file name, section name, attribute names and
 * key strings that locate each of those settings.
 */
namespace GARVOVAN.SystemManager
{
    public class ConfigurationData
    {
        public string strProvider;
        public string strPersistSecurityInfo;
        public string strUserID;
        public string strPassword;
        public string strInitialCatalog;
        public string strDataSource;
        public string strLogPath;
        public string strCompany;
        public string strCopyright;
    }
    public class ConfigurationConstant
    {
        /// <summary>
        /// These are const fields, so their values are copied into any assembly that uses them when
        /// it is compiled.
        /// </summary>
        public const string FILE_NAME = "Setup.config";
        public const string ATTR_KEY = "key";
        public const string ATTR_VAL = "value";
        public const string ATTR_VEC = "vector";
        public const string SECTION = "appSettings";
        public const string PROVIDER = "Provider";
        public const string PERSIST_SECURITY_INFO = "Persist Security Info";
        public const string USER_ID = "User ID";
        public const string PASSWORD = "Password";
        public const string INITIAL_CATALOG = "Initial Catalog";
        public const string DATA_SOURCE = "Data Source";
        public const string LOG_PATH = "Log Path";
        public const string COMPANY = "Company";
        public const string COPYRIGHT = "Copyright";
        public const string LOCAL = "(local)";
    }
}
