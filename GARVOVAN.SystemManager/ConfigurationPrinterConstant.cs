/*
 * Mirrors the setup settings for printers. ConfigurationPrinterData holds the label and document
 * printer names, and ConfigurationPrinterConstant gives the file, section, attribute and key names
 * that locate both.
 */
namespace GARVOVAN.SystemManager
{
    public class ConfigurationPrinterData
    {
        public string strPrinterLabel;
        public string strPrinterDocument;
    }
    public class ConfigurationPrinterConstant
    {
        public const string FILE_NAME = "Printer.config";
        public const string ATTR_KEY = "key";
        public const string ATTR_VAL = "value";
        public const string ATTR_VEC = "vector";
        public const string SECTION = "appSettings";
        public const string PRINTER_LABEL_NAME = "PrinterLabel";
        public const string PRINTER_DOCUMENT_NAME = "PrinterDocument";
    }
}
