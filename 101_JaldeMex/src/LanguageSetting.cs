using System;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;

using JaldeMex.SoftwareUpdate;
using JaldeMex.SoftwareUpdate.ViewModels.TabSettings;

/// <summary>
/// Language is set based on registry value if available or user locale
/// </summary>
public sealed class LanguageSetting : RegistrySetting
{
	public static readonly string DefaultCultureName = Constants.languages_en_US;
	private static EventHandler _languageChanged;

	/// <summary>
	/// The stored value is the LCID as an invariant decimal string; the default is the LCID of the
	/// default culture.
	/// </summary>
	public LanguageSetting()
		: base(SettingNames.UserSelectedLanguageSetting, new CultureInfo(DefaultCultureName).LCID.ToString(CultureInfo.InvariantCulture))
	{
	}

	/// <summary>
	/// Since only a few languages are supported, CultureInfo can't be retrieved easily from LCID
	/// https://msdn.microsoft.com/en-us/library/windows/desktop/dd373805(v=vs.85).aspx
	/// This list among with language selection combo box need to be updated when new languages are to be supported
	/// </summary>
	public Collection<CultureInfo> SupportedCultures = new Collection<CultureInfo> {
		new CultureInfo(Constants.languages_en_US),
		new CultureInfo(Constants.languages_de_DE),
		new CultureInfo(Constants.languages_es_ES),
		new CultureInfo(Constants.languages_fr_FR),
		new CultureInfo(Constants.languages_it_IT),
		new CultureInfo(Constants.languages_ja_JP),
		new CultureInfo(Constants.languages_ko_KR),
		new CultureInfo(Constants.languages_ru_RU),
		new CultureInfo(Constants.languages_zh_TW),
		new CultureInfo(Constants.languages_zh_CN)
	};

	public CultureInfo Language
	{
		get
		{
			return new CultureInfo(LcidFromRegistry);
		}
		set
		{
			// Handlers are raised before the new LCID is stored, so a handler reading Language
			// still gets the old value.
			OnLanguageChanged();
			SettingsValue = value.LCID.ToString(CultureInfo.InvariantCulture);
		}
	}

	/// <summary>
	/// Event should be raised when the user has changed application language
	/// </summary>
	public static void AddLanguageChangedHandler(EventHandler handler)
	{
		// Lock-free add: retry the compare-exchange until no other thread changed the delegate
		// between read and write.
		var exchangedValue = _languageChanged;
		EventHandler initialValue;
		do
		{
			initialValue = exchangedValue;
			EventHandler desiredValue = (EventHandler)Delegate.Combine(initialValue, handler);
			exchangedValue = System.Threading.Interlocked.CompareExchange(ref _languageChanged, desiredValue, initialValue);
		} while (exchangedValue != initialValue);
	}

	/// <summary>
	/// Event should be raised when the user has changed application language
	/// </summary>
	public static void RemoveLanguageChangedHandler(EventHandler handler)
	{
		// Same lock-free pattern as the add, using Delegate.Remove; removing an absent handler
		// leaves the list unchanged.
		var exchangedValue = _languageChanged;
		EventHandler initialValue;
		do
		{
			initialValue = exchangedValue;
			EventHandler desiredValue = (EventHandler)Delegate.Remove(initialValue, handler);
			exchangedValue = System.Threading.Interlocked.CompareExchange(ref _languageChanged, desiredValue, initialValue);
		} while (exchangedValue != initialValue);
	}

	private static void OnLanguageChanged()
	{
		// Copied to a local so a concurrent remove cannot null the field between the check and the
		// call.
		var myHandler = _languageChanged;
		myHandler?.Invoke(null, EventArgs.Empty);
	}

	private int LcidFromRegistry
	{
		get
		{
			int currentLcid;
			try
			{
				// A non-numeric or out-of-range value throws here and is reset to the default
				// LCID.
				currentLcid = Convert.ToInt32(SettingsValue);
			}
			catch
			{
				ResetSetting();
				currentLcid = LcidFromRegistry;
			}

			//If culture comes from unsupported language (Escape data integrity)
			if (!LCIDBelongsToSupportedLanguage(currentLcid))
			{
				ResetSetting();
				currentLcid = LcidFromRegistry;
			}

			return currentLcid;
		}
	}

	private bool LCIDBelongsToSupportedLanguage(int inputLangtotest)
	{
		return SupportedCultures.Any(x => x.LCID == inputLangtotest);
	}
}
