using System;
using System.IO;
using System.Reflection;

namespace PixelAdsBuilder
{
/////////////////////////////////////////////////////////////////////////////
// ResHelper class
////
/// <summary>
/// Reads the text of a file embedded in an assembly, found by the end of its manifest name.
/// </summary>
public class ResHelper
{
	/// <summary>
	/// A missing file gives null, or throws when throwifmissing is set.
	/// </summary>
	public static object Get(Assembly assembly, string name, bool ignorecase, bool throwifmissing)
	{
		StringComparison cmp = ignorecase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
		foreach(string resname in assembly.GetManifestResourceNames())
		{
			if(!resname.EndsWith("." + name, cmp)) continue;
			using(StreamReader sr = new StreamReader(assembly.GetManifestResourceStream(resname)))
			{
				return sr.ReadToEnd();
			}
		}
		if(throwifmissing) throw new FileNotFoundException("Resource not found: " + name);
		return null;
	}
}
/////////////////////////////////////////////////////////////////////////////
}
