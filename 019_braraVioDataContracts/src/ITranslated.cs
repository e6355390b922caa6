/*
 * Entity with translated text. It names the translated property and its reference-id property, and
 * adds, clears or removes translations per culture.
 */
#region Using Directives

#endregion // Using Directives

namespace braraVio.Data.Contracts
{
	#region ITranslated

	public interface ITranslated
	{
		string TranslatedProperty
		{ get; }

		string TranslatedReferenceIdProperty
		{ get; }

		void AddTranslation(ITranslation translation);
		void AddTranslation(string culture, string value);
		void ClearTranslations();
		void RemoveTranslation(string culture);
	}

	#endregion // ITranslated
}
