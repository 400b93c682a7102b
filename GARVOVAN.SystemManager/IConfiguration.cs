/*
 * Sets or reads a settings file path, and gets or sets values by section and attribute key.
 */
namespace GARVOVAN.SystemManager
{
    public interface IConfiguration
    {
        void SetFilePath(string szConfigurationFilePath);
        string GetFilePath();
        string GetValue(string strSection, string strAttributeKey);
        void SetValue(string strSection, string strAttributeKey, string strAttributeValue);
    }
}
