/*
 * Declares the same four members as IConfiguration in a separate interface, differing only in one
 * parameter name.
 */
namespace GARVOVAN.SystemManager
{
    public interface IConfigurationPrinter
    {
        void SetFilePath(string szConfigurationPrinterFilePath);
        string GetFilePath();
        string GetValue(string strSection, string strAttributeKey);
        void SetValue(string strSection, string strAttributeKey, string strAttributeValue);
    }
}
