/*
 * Keeps user settings as an XML document in memory, loaded from the given file or started fresh
 * with a declaration and an empty "configuration" root when the file is missing or cannot be
 * parsed. The indexer finds or creates a "section" element by its name attribute and wraps it in a
 * ConfigSection. Changes stay in memory until Save writes the whole document back to the
 * constructor's file name.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Xml;

namespace PixelAdsBuilder
{
/////////////////////////////////////////////////////////////////////////////
// Config class
////
public class Config
{
	private XmlDocument _xmldoc;
	private string _filename;

	public Config(string filename)
	{
		_filename = filename;
	
		_xmldoc = new XmlDocument();
		_xmldoc.XmlResolver = null;
		bool createnew = true;
		if(File.Exists(_filename))
		{
			try
			{
				_xmldoc.Load(_filename);
				createnew = false;
			}
			catch
			{
				// A load that fails midway leaves what it read, such as the declaration.
				_xmldoc.RemoveAll();
				createnew = true;
			}
		}

		if(createnew)
		{
			_xmldoc.AppendChild(_xmldoc.CreateXmlDeclaration("1.0","UTF-8",String.Empty));
			_xmldoc.AppendChild(_xmldoc.CreateElement("configuration"));
		}
	}

	public ConfigSection this[string sectionname]
	{
		get
		{
			// Empty or all-whitespace names throw; a name with spaces around it is matched and
			// stored untrimmed.
			if(sectionname.Trim().Length == 0)
			{
				throw new Exception("Section name cannot be empty!");
			}

			// Get configuration element
			XmlNode config;
			if(_xmldoc.DocumentElement != null)
			{
				config = _xmldoc.DocumentElement;
			}
			else
			{
				// Recreates the root if it is gone, for example after the document is emptied
				// through the XmlDocument property.
				config = _xmldoc.AppendChild(_xmldoc.CreateElement("configuration"));
			}

			// Select configuration section node
			XmlNode sectionnode = null;
			// The first section whose name matches exactly (case-sensitive) wins, and later
			// duplicates are ignored.
			foreach(XmlNode node in config.SelectNodes("section"))
			{
				XmlAttribute nameattr = node.Attributes["name"];
				if(nameattr != null && nameattr.Value == sectionname)
				{
					sectionnode = node;
					break;
				}
			}
			if(sectionnode == null)
			{
				// The new section is appended, so later lookups of the same name find it rather
				// than adding another.
				sectionnode = config.AppendChild(_xmldoc.CreateElement("section"));
				this.SetAttribute(sectionnode, "name", sectionname);   
			}

			// Each call returns a new wrapper over the same node.
			return new ConfigSection(this, sectionnode);
		}
	}

	public ConfigSection Section(string sectionname)
	{
		return this[sectionname];
	}

	/// <summary>
	/// A non-empty value creates or updates the attribute, and an empty value removes it.
	/// </summary>
	private void SetAttribute(XmlNode node, string attrname, string value)
	{
		XmlAttribute attr = node.Attributes[attrname];

		// Set or update attribute
		if(value.Length > 0)
		{
			if(attr == null)
			{
				attr = _xmldoc.CreateAttribute(attrname);
				attr.Value = value;
				node.Attributes.Append(attr);
			}
			else
			{
				attr.Value = value;
				node.Attributes.Append(attr);
			}
		}
			// Remove attribute
		else
		{
			if(attr != null)
			{
				node.Attributes.Remove(attr);
			}
		}
	}

	public XmlDocument XmlDocument
	{
		get { return _xmldoc; }
	}

	public void Save()
	{
		// Overwrites the file with the whole document, and any write error reaches the caller.
		_xmldoc.Save(_filename);
	}
}
/////////////////////////////////////////////////////////////////////////////
}
