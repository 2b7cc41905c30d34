/*
 * Wraps one XML element as a settings section: nested sections are "section" child elements keyed
 * by a name attribute, and values are "item" elements holding name and value attributes. The
 * indexer creates a missing section instead of returning null, so merely reading a section can add
 * nodes to the document. The typed Get and Set overloads convert through strings and go through
 * InternalGet and InternalSet. Arrays live in a child element named after the array, holding
 * "arrayitem" elements. Every node is created from the parent Config's XmlDocument, and Save hands
 * off to that parent.
 */
using System;
using System.Collections;
using System.Xml;
namespace PixelAdsBuilder
{
	public class ConfigSection
	{
		private Config _parent = null;
		private XmlNode _section = null;

		public ConfigSection(Config parent, XmlNode section)
		{
			_parent = parent;
			_section = section;
		}

		/// <summary>
		/// Looks up or creates a child section, so the returned object always points at a node that
		/// exists in the document.
		/// </summary>
		public ConfigSection this[string sectionname] 
		{
			get 
			{
				if (sectionname.Trim().Length == 0)
				{
					throw(new Exception("Section name cannot be empty!"));
				}

				XmlNode section = _section.SelectSingleNode("section[@name='" + sectionname +"']");
				if (section == null)
				{
					section = _section.AppendChild(_parent.XmlDocument.CreateElement("section"));
					SetAttribute(section, "name", sectionname);
				}
				return new ConfigSection(_parent, section);
			}
		}

		//an object oriented way of implementing it
		public ConfigSection Section(string sectionname)
		{
			return this[sectionname];
		}

		public void Save()
		{
			_parent.Save();
		}

		private string GetAttribute(XmlNode node, string attrname, string defval)
		{
			XmlAttribute attr = node.Attributes[attrname];

			if (attr != null)
			{
				return attr.Value;
			}
			else
			{
				return defval;
			}
		}

		private void SetAttribute(XmlNode node, string attrname, string value)
		{
			XmlAttribute attr = node.Attributes[attrname];

			// An empty value deletes the attribute rather than storing "", so after Set(name, "")
			// a Get returns its default.
			if (value.Length > 0)
			{
				if (attr == null)
				{
					attr = _parent.XmlDocument.CreateAttribute(attrname);
					attr.Value = value;
					node.Attributes.Append(attr);
				}
				else
				{
					attr.Value = value;
					node.Attributes.Append(attr);
				}
			}
			else
			{
				if (attr != null)
				{
					node.Attributes.Remove(attr);
				}
			}
		}

		/// <summary>
		/// Returns defval when either the item element or its value attribute is missing.
		/// </summary>
		protected string InternalGet(string name, string defval)
		{
			XmlNode item = _section.SelectSingleNode("item[@name='" + name + "']");			

			if (item != null)
			{
				return GetAttribute(item, "value", defval);
			}
			else
			{
				return defval;
			}
		}

		protected void InternalSet(string name, string value)
		{
			// Reuses an existing item with this name or appends a new one, so repeated Sets never
			// duplicate the element.
			XmlNode item = _section.SelectSingleNode("item[@name='" + name + "']");

			if (item == null)
			{
				item = _parent.XmlDocument.CreateElement("item");
				_section.AppendChild(item);
			}

			SetAttribute(item, "name", name);
			SetAttribute(item, "value", value);
		}

		#region Typed Get/Set method

		// Get/Set a string value
		public string Get(string name, string defval)
		{
			return InternalGet(name, defval);
		}

		public void Set(string name, string value)
		{
			InternalSet(name, value);
		}

		// Get/Set a integer value
		public int Get(string name, int defval)
		{
			// The default goes through the same string path, e.g. Get("w", 5) with no item yields
			// "5" and then 5; stored text that is not an integer makes int.Parse throw.
			string val = InternalGet(name, defval.ToString());

			return int.Parse(val);
		}

		public void Set(string name, int value)
		{
			InternalSet(name, value.ToString());
		}

		// Get/Set a boolean value
		public bool Get(string name, bool defval)
		{
			string val = InternalGet(name, defval.ToString());
			return bool.Parse(val);
		}
		
		public void Set(string name, bool value)
		{
			InternalSet(name, value.ToString());
		}
		#endregion

		#region Array method
		public ArrayList GetArray(string name)
		{
			XmlNode arraynode = _section.SelectSingleNode(name);

			if (arraynode == null)
			{
				return new ArrayList();
			}

			ArrayList arr = new ArrayList();
			foreach(XmlNode node in arraynode.SelectNodes("arrayitem"))
			{
				arr.Add(GetAttribute(node, "value", ""));
			}

			return arr;
		}

		public void SetArray(string name, ArrayList values)
		{
			XmlNode arraynode = _section.SelectSingleNode(name);

			if (arraynode == null)
			{
				arraynode = _section.AppendChild(_parent.XmlDocument.CreateElement(name));
			}

			// Clears the existing children and attributes so the stored list matches the given
			// values exactly instead of adding to them.
			arraynode.RemoveAll();

			foreach(string val in values)
			{
				XmlNode item = arraynode.AppendChild(_parent.XmlDocument.CreateElement("arrayitem"));
				SetAttribute(item, "value", val);
			}
		}
		#endregion
	}
}
