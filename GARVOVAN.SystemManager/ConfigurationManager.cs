/*
 * Keeps two XML settings files, a printer file and a setup file, each with one class that loads it
 * into memory, answers key lookups and writes changes back. Each class first resolves a path, then
 * loads the file or, if it is absent, writes a built-in default document to that path. Lookups
 * walk the children of a named section under the root and match each child's key attribute. Setup
 * values are stored as a ciphertext and vector pair run through the Encryption library, while
 * printer values stay in plain text. Every successful SetValue saves the whole document to disk
 * straight away.
 */
using System;
using System.Xml;
using System.Reflection;
using System.IO;

using Encryption;

namespace GARVOVAN.SystemManager
{
	public class ConfigurationPrinter : IConfigurationPrinter
	{
		/// <summary>
		/// The in-memory copy that all reads and writes use, replaced as a whole with the path
		/// whenever p_SetFilePath runs.
		/// </summary>
		private XmlDocument m_xmlDoc;
		private string m_strFilePath;

		private void p_ConfigurationPrinter(string strFilePath)
		{
			// Only the exact empty string selects the default; any other value, null included,
			// goes to p_SetFilePath as it is.
			if (strFilePath == string.Empty)
			{
				Assembly Info = Assembly.GetExecutingAssembly();
				string Path = Info.Location;
				string DirectoryPath = System.IO.Path.GetDirectoryName(Path);

				// For an assembly loaded from C:\App\Lib.dll this gives C:\App\Printer.config,
				// next to the assembly rather than the working directory.
				p_SetFilePath(DirectoryPath + @"\Printer.config");
			}
			else
			{
				p_SetFilePath(strFilePath);
			}
		}

		public ConfigurationPrinter()
		{
			p_ConfigurationPrinter("");
		}

		public ConfigurationPrinter(string strFilePath)
		{
			p_ConfigurationPrinter(strFilePath);
		}

		public void SetFilePath(string strFilePath)
		{
			try
			{
				p_SetFilePath(strFilePath);
			}
			catch (Exception e)
			{
				throw e;
			}
		}


		public void p_SetFilePath(string strFilePath)
		{
			m_strFilePath = strFilePath;
			m_xmlDoc = new XmlDocument();

			// With no file present, the defaults are saved at once, so building the object can
			// create the file, and a failed save surfaces from the constructor.
			if (File.Exists(m_strFilePath))
			{
				m_xmlDoc.Load(m_strFilePath);
			}
			else
			{
				m_xmlDoc.LoadXml("<?xml version='1.0' encoding='utf-8'?>" +
				"<ConfigurationPrinter>" +
				"  <appSettings>" +
				"    <add key='PrinterLabel' value='PrinterLabel' vector='142 17 17 176 178 220 3 240' />" +
				"    <add key='PrinterDocument' value='PrinterDocument' vector='127 100 77 235 57 205 250 18' />" +
				"  </appSettings>" +
				"</ConfigurationPrinter>");

				m_xmlDoc.Save(m_strFilePath);
			}
		}

		public string GetFilePath()
		{
			try
			{
				return m_strFilePath;
			}
			catch (Exception e)
			{
				throw e;
			}
		}

		/// <summary>
		/// Returns the live document, so edits made through it change later lookups but reach the
		/// disk only when a SetValue call saves.
		/// </summary>
		public XmlDocument GetXMLDoc()
		{
			return m_xmlDoc;
		}

		/// <summary>
		/// A key missing from the section gives an empty string, not an error, so callers cannot
		/// tell it apart from a stored empty value.
		/// </summary>
		public string GetValue(string strSection, string strAttributeKey)
		{
			string strAttributeValue = "";

			try
			{

				strAttributeValue = p_GetValue(strSection, strAttributeKey);
			}
			catch(Exception exc)
			{
				throw exc;
			}

			return strAttributeValue;
		}

		public void SetValue(string strSection, string strAttributeKey, string strAttributeValue)
		{
			try
			{
				p_SetValue(strSection, strAttributeKey, strAttributeValue);
			}
			catch (Exception e)
			{
				throw e;
			}
		}

		private string p_GetDecryptedValue(string strEncryptedString, string strIV)
		{
			string[] pvappEncryptedKey = new string[] {strEncryptedString, strIV};
			Cryptography crypto = new Cryptography();

			return (crypto.Decrypt(pvappEncryptedKey));
		}

		private string[] p_GetEncryptedValue(string strValue)
		{
			Cryptography crypto = new Cryptography();

			return (crypto.Encrypt(strValue));
		}



		/// <summary>
		/// The value attribute is returned as stored, without passing it to the decryption helper.
		/// </summary>
		private string p_GetValue(string strSection, string strAttributeKey)
		{
			string strAttributeValue = "";
			XmlNode mainNode = p_GetNode(strSection, strAttributeKey);

			if (mainNode != null)
			{
				XmlNode attributeValue = mainNode.Attributes.GetNamedItem("value");
				XmlNode attributeVector = mainNode.Attributes.GetNamedItem("vector");

				// decryption is not needed for section Printer
				strAttributeValue = attributeValue.Value;
			}

			return strAttributeValue;
		}

		/// <summary>
		/// The section path is relative to the root element, so "appSettings" selects
		/// ConfigurationPrinter/appSettings, and only the first match is searched.
		/// </summary>
		private System.Xml.XmlNode p_GetNode(string strSection, string strAttributeKey)
		{
			System.Xml.XmlNode mainNode = m_xmlDoc.SelectSingleNode("ConfigurationPrinter/" + strSection);

			// A section that exists but has no children is reported as an empty file, so callers
			// get an exception rather than a null node.
			if (!mainNode.HasChildNodes)
			{
				throw (new Exception("File ConfigurationPrinter is empty."));
			}

			System.Xml.XmlNodeList nodeList = mainNode.ChildNodes;


			// Children are checked in document order, so with duplicate keys the first one wins
			// and later duplicates are never read or written.
			for (int i = 0; i < nodeList.Count; i++)
			{
				System.Xml.XmlNode currentNode = nodeList.Item(i);
				String key = currentNode.Attributes.GetNamedItem("key").Value;
				if (key == strAttributeKey)
				{
					return (currentNode);
				}
			}

			return null;
		}

		/// <summary>
		/// An unknown key returns without saving, so the file on disk is only rewritten when a
		/// matching entry changes.
		/// </summary>
		private void p_SetValue(string strSection, string strAttributeKey, string strAttributeValue)
		{
			XmlNode attribute = p_GetNode(strSection, strAttributeKey);

			if (attribute == null)
			{
				return;
			}

			string[] encryption = p_GetEncryptedValue(strAttributeValue);

			XmlNode attributeValue = attribute.Attributes.GetNamedItem("value");
			XmlNode attributeVector = attribute.Attributes.GetNamedItem("vector");

			// The plain value goes into the file while the vector is taken from a fresh encryption
			// of that value, so both attributes change on every save.
			attributeValue.Value = strAttributeValue; // for section Printer encryption is not needed
			attributeVector.Value = encryption[1];

			m_xmlDoc.Save(m_strFilePath);
		}
	}


	public class Configuration : IConfiguration
	{
		private XmlDocument m_xmlDoc;
		private string m_strFilePath;

		/// <summary>
		/// Same path rule as the printer class, but it defaults to Setup.config in the assembly's
		/// directory.
		/// </summary>
		private void p_Configuration(string strFilePath)
		{
			if (strFilePath == string.Empty)
			{
				Assembly Info = Assembly.GetExecutingAssembly();
				string Path = Info.Location;
				string DirectoryPath = System.IO.Path.GetDirectoryName(Path);

				p_SetFilePath(DirectoryPath + @"\Setup.config");
			}
			else
			{
				p_SetFilePath(strFilePath);
			}
		}

		public Configuration()
		{
			p_Configuration("");
		}

		public Configuration(string strFilePath)
		{
			p_Configuration(strFilePath);
		}

		public void SetFilePath(string strFilePath)
		{
			try
			{
				p_SetFilePath(strFilePath);
			}
			catch (Exception e)
			{
				throw e;
			}
		}


		public void p_SetFilePath(string strFilePath)
		{
			m_strFilePath = strFilePath;
			m_xmlDoc = new XmlDocument();

			if (File.Exists(m_strFilePath))
			{
				m_xmlDoc.Load(m_strFilePath);
			}
			else
			{
				// These default entries are already in encrypted form, each value paired with the
				// vector that p_GetValue passes back for decryption.
				m_xmlDoc.LoadXml("<?xml version='1.0' encoding='utf-8'?>" +
				"<configuration>" +
				"  <appSettings>" +
				"    <add key='Provider' value='MPL2T6kJmHaZTEu4YEfhXQ==' vector='142 17 17 176 178 220 3 240' />" +
				"    <add key='Persist Security Info' value='SaH5j+oGb9I=' vector='127 100 77 235 57 205 250 18' />" +
				"    <add key='User ID' value='7l1W/rcJXZ8=' vector='243 43 3 132 41 153 246 60' />" +
				"    <add key='Password' value='7Gsui2l8eSc=' vector='38 32 44 252 130 141 206 165' />" +
				"    <add key='Initial Catalog' value='sxPy+PguK1c=' vector='70 64 93 98 9 134 101 184' />" +
				"    <add key='Data Source' value='gh0j/AO5u2Y=' vector='25 113 89 102 42 4 215 213' />" +
				"    <add key='Log Path' value='2Uv5sTGvVy4=' vector='168 97 113 171 1 104 239 188' />" +
				"    <add key='Company' value='kjdye6crvyS/x+73Q2sYMh6iogG6dQIz' vector='90 42 255 78 230 221 168 127' />" +
				"    <add key='Copyright' value='kjdye6crvyS/x+73Q2sYMh6iogG6dQIz' vector='90 42 255 78 230 221 168 127' />" +
				"  </appSettings>" +
				"</configuration>");

				m_xmlDoc.Save(m_strFilePath);
			}
		}

		public string GetFilePath()
		{
			try
			{
				return m_strFilePath;
			}
			catch (Exception e)
			{
				throw e;
			}
		}

		public XmlDocument GetXMLDoc()
		{
			return m_xmlDoc;
		}

		public string GetValue(string strSection, string strAttributeKey)
		{
			string strAttributeValue = "";

			try
			{

				strAttributeValue = p_GetValue(strSection, strAttributeKey);
			}
			catch(Exception exc)
			{
				throw exc;
			}

			return strAttributeValue;
		}

		public void SetValue(string strSection, string strAttributeKey, string strAttributeValue)
		{
			try
			{
				p_SetValue(strSection, strAttributeKey, strAttributeValue);
			}
			catch (Exception e)
			{
				throw e;
			}
		}

		private string p_GetDecryptedValue(string strEncryptedString, string strIV)
		{
			string[] pvappEncryptedKey = new string[] {strEncryptedString, strIV};
			Cryptography crypto = new Cryptography();

			return (crypto.Decrypt(pvappEncryptedKey));
		}

		private string[] p_GetEncryptedValue(string strValue)
		{
			Cryptography crypto = new Cryptography();

			return (crypto.Encrypt(strValue));
		}



		private string p_GetValue(string strSection, string strAttributeKey)
		{
			string strAttributeValue = "";
			XmlNode mainNode = p_GetNode(strSection, strAttributeKey);

			if (mainNode != null)
			{
				XmlNode attributeValue = mainNode.Attributes.GetNamedItem("value");
				XmlNode attributeVector = mainNode.Attributes.GetNamedItem("vector");

				// Decrypt receives a two-element array with the ciphertext first and the vector
				// second, the same order in which p_SetValue stores Encrypt's result.
				strAttributeValue = p_GetDecryptedValue(attributeValue.Value, attributeVector.Value);
			}

			return strAttributeValue;
		}

		private System.Xml.XmlNode p_GetNode(string strSection, string strAttributeKey)
		{
			System.Xml.XmlNode mainNode = m_xmlDoc.SelectSingleNode("configuration/" + strSection);

			// The same empty-section rule applies, with a message naming this file's root element.
			if (!mainNode.HasChildNodes)
			{
				throw (new Exception("File configuration is empty."));
			}

			System.Xml.XmlNodeList nodeList = mainNode.ChildNodes;


			for (int i = 0; i < nodeList.Count; i++)
			{
				System.Xml.XmlNode currentNode = nodeList.Item(i);
				String key = currentNode.Attributes.GetNamedItem("key").Value;
				if (key == strAttributeKey)
				{
					return (currentNode);
				}
			}

			return null;
		}

		private void p_SetValue(string strSection, string strAttributeKey, string strAttributeValue)
		{
			XmlNode attribute = p_GetNode(strSection, strAttributeKey);

			if (attribute == null)
			{
				return;
			}

			// Encryption runs before any attribute is touched, so if it throws, the document and
			// the file are left as they were.
			string[] encryption = p_GetEncryptedValue(strAttributeValue);

			XmlNode attributeValue = attribute.Attributes.GetNamedItem("value");
			XmlNode attributeVector = attribute.Attributes.GetNamedItem("vector");

			// Element 0 of the Encrypt result becomes the stored value and element 1 the vector,
			// so a later GetValue can rebuild the pair for Decrypt.
			attributeValue.Value = encryption[0];
			attributeVector.Value = encryption[1];

			// Each call rewrites the whole file at the path last given to p_SetFilePath, including
			// any changes made through GetXMLDoc.
			m_xmlDoc.Save(m_strFilePath);
		}
	}
}
