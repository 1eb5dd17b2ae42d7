/*---------------------------------------------------------------------------*
 *	CIDLib::Studio::Data::Driver::Courier                                    *
 *---------------------------------------------------------------------------*
 *	ACourierDll.cpp.cs                                                       *
 *	This file provides the implementation for class ACourierDll.             *
 *---------------------------------------------------------------------------*/



using Studio.Data.Driver;
using Studio.Data.Driver.File;


namespace Studio.Data.Driver.Courier
{
public partial class ACourierDll : ADll
{
/*---------------------------------------------------------------------------*
 *   P U B L I C   S T A T I C   M E T H O D S                               *
 *---------------------------------------------------------------------------*/

// Registry methods

	static public string FennozaS1RegistryKey
	{
		get
		{
			// The full registry path, hive prefix included, written with escaped backslashes; the
			// directory paths further down use verbatim strings, where a single backslash is
			// literal.
			return "HKEY_LOCAL_MACHINE\\SOFTWARE\\Zallanex Electric\\FennoZa S1 Studio";
		}
	}



	static public string FennozaS1PathRegistryName
	{
		get
		{
			// The value name to read under the S1 key, paired with FennozaS1RegistryKey.
			return "Path";
		}
	}



	static public string CourierDataModelsRegistryKey
	{
		get
		{
			// A subkey nested one level under the path that FennozaS1RegistryKey returns.
			return "HKEY_LOCAL_MACHINE\\SOFTWARE\\Zallanex Electric\\FennoZa S1 Studio\\Courier Data Models";
		}
	}



	static public string StudioInstallDirRegistryName
	{
		get
		{
			// The value name for the install directory, which is separate from the Path value
			// above.
			return "InstallDir";
		}
	}



// Directory methods

	static public string S1StudioDir
	{
		get
		{
			return "Studio";
		}
	}



	static public string CourierSnRDir
	{
		get
		{
			// Relative paths with no drive or leading separator, so they need a base directory
			// before use; each Defaults or Rdf folder nests inside its product folder.
			return @"Courier\S&R-Courier";
		}
	}



	static public string CourierSnRSetDataModelsDir
	{
		get
		{
			return @"Courier\S&R-Courier\Defaults";
		}
	}



	static public string CourierSnRDnpDataModelsDir
	{
		get
		{
			return @"Courier\S&R-Courier\Defaultdnp";
		}
	}



	static public string CourierSnRRdfDir
	{
		get
		{
			return @"Courier\S&R-Courier\Rdf";
		}
	}



	static public string CourierPslDir
	{
		get
		{
			return @"Courier\PSL";
		}
	}



	static public string CourierPslDataModelsDir
	{
		get
		{
			return @"Courier\PSL\Defaults";
		}
	}



	static public string CourierPslRdfDir
	{
		get
		{
			// Unlike its siblings, this returns an empty string rather than a relative path, and
			// it never returns null.
			return string.Empty;
		}
	}



	static public string CourierMenuDir
	{
		get
		{
			return @"Courier\Menu";
		}
	}



	static public string CourierMenuLngDataModelsDir
	{
		get
		{
			return @"Courier\Menu\Defaults";
		}
	}



	static public string CourierMonitorDir
	{
		get
		{
			return @"Courier\Monitor";
		}
	}



	static public string CourierMonitorCelDataModelsDir
	{
		get
		{
			return @"Courier\Monitor\Defaults";
		}
	}



	static public string CourierGooseDir
	{
		get
		{
			return @"Courier\Goose";
		}
	}



	static public string CourierGooseGslDataModelsDir
	{
		get
		{
			return @"Courier\Goose\Defaults";
		}
	}



// Other methods

	static public string CourierSnRBridgeName
	{
		get
		{
			// Bare library file names with no directory; the SnR and PSL names carry a Studio.
			// prefix, while the MTE and Dnp names do not.
			return @"Studio.CourierSARBridge.dll";
		}
	}



	static public string CourierPslBridgeName
	{
		get
		{
			return @"Studio.CourierPSLBridge.dll";
		}
	}



	static public string CourierMteBridgeName
	{
		get
		{
			return @"CourierMTE.dll";
		}
	}



	static public string CourierDnpBridgeName
	{
		get
		{
			return @"CourierDnp.dll";
		}
	}





} // End Of ACourierDll
} // End Of Namespace
