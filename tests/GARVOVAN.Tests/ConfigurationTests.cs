using System;
using System.IO;
using GARVOVAN.SystemManager;
using NUnit.Framework;

namespace GARVOVAN.Tests
{
	public class ConfigurationTests
	{
		string m_strFolder;

		[SetUp]
		public void SetUp()
		{
			m_strFolder = Path.Combine(Path.GetTempPath(), "garvovan-config-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(m_strFolder);
		}

		[TearDown]
		public void TearDown()
		{
			Directory.Delete(m_strFolder, true);
		}

		[Test]
		public void SetupConfigWritesDefaultsAndKeepsEncryptedValues()
		{
			string strPath = Path.Combine(m_strFolder, "Setup.config");
			Configuration cnf = new Configuration(strPath);
			Assert.That(File.Exists(strPath), Is.True);
			string strDefaultVector = cnf.GetXMLDoc().SelectSingleNode("configuration/appSettings/add[@key='Data Source']/@vector").Value;

			cnf.SetValue(ConfigurationConstant.SECTION, ConfigurationConstant.DATA_SOURCE, "127.0.0.1,1433");

			string strSaved = File.ReadAllText(strPath);
			Assert.That(strSaved, Does.Not.Contain("127.0.0.1"));
			Assert.That(strSaved, Does.Not.Contain(strDefaultVector));
			Assert.That(cnf.GetValue("appSettings", "Data Source"), Is.EqualTo("127.0.0.1,1433"));
			Assert.That(new Configuration(strPath).GetValue("appSettings", "Data Source"), Is.EqualTo("127.0.0.1,1433"));
		}

		[Test]
		public void UnknownKeyReadsEmptyAndIsNeverAdded()
		{
			string strPath = Path.Combine(m_strFolder, "Setup.config");
			Configuration cnf = new Configuration(strPath);
			string strBefore = File.ReadAllText(strPath);

			cnf.SetValue("appSettings", "No Such Key", "x");

			Assert.That(cnf.GetValue("appSettings", "No Such Key"), Is.EqualTo(""));
			Assert.That(File.ReadAllText(strPath), Is.EqualTo(strBefore));
		}

		[Test]
		public void EmptySectionThrows()
		{
			string strPath = Path.Combine(m_strFolder, "Empty.config");
			File.WriteAllText(strPath, "<configuration><appSettings></appSettings></configuration>");

			Exception ex = Assert.Throws<Exception>(() => new Configuration(strPath).GetValue("appSettings", "Log Path"));
			Assert.That(ex.Message, Is.EqualTo("File configuration is empty."));
		}

		[Test]
		public void DefaultConstructorUsesSetupConfigBesideTheAssembly()
		{
			string strExpected = Path.Combine(Path.GetDirectoryName(typeof(Configuration).Assembly.Location), "Setup.config");
			Configuration cnf = new Configuration();
			Assert.That(Path.GetFullPath(cnf.GetFilePath().Replace('\\', Path.DirectorySeparatorChar)), Is.EqualTo(strExpected));
			Assert.That(File.Exists(strExpected), Is.True);
		}

		[Test]
		public void PrinterConfigKeepsPlainValuesWithNewVector()
		{
			string strPath = Path.Combine(m_strFolder, "Printer.config");
			ConfigurationPrinter cnf = new ConfigurationPrinter(strPath);
			Assert.That(cnf.GetValue("appSettings", ConfigurationPrinterConstant.PRINTER_LABEL_NAME), Is.EqualTo("PrinterLabel"));
			Assert.That(cnf.GetValue("appSettings", ConfigurationPrinterConstant.PRINTER_DOCUMENT_NAME), Is.EqualTo("PrinterDocument"));

			cnf.SetValue("appSettings", "PrinterLabel", "Zebra ZT410");

			System.Xml.XmlNode node = new ConfigurationPrinter(strPath).GetXMLDoc().SelectSingleNode("ConfigurationPrinter/appSettings/add[@key='PrinterLabel']");
			Assert.That(node.Attributes["value"].Value, Is.EqualTo("Zebra ZT410"));
			Assert.That(node.Attributes["vector"].Value, Is.Not.EqualTo("142 17 17 176 178 220 3 240"));
			Assert.That(node.Attributes["vector"].Value.Split(' ').Length, Is.EqualTo(8));
			Assert.That(new ConfigurationPrinter(strPath).GetValue("appSettings", "PrinterLabel"), Is.EqualTo("Zebra ZT410"));
		}
	}
}
