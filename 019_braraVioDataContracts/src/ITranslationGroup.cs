/*
 * Set of translations belonging to Owner, with Count, CurrentValue and LINQ-style Any and
 * FirstOrDefault. Translations are added one at a time, by culture and value, or in bulk through
 * AddGroup. Both RemoveTranslation overloads, by instance or by culture, return a bool.
 * TranslationObjectId is nullable and settable.
 */
using System;
using System.Collections.Generic;

#region Using Directives

using System.ComponentModel;

#endregion // Using Directives

namespace braraVio.Data.Contracts
{
	#region ITranslationGroup

	public interface ITranslationGroup : INotifyPropertyChanged
	{
		void AddGroup(IEnumerable<ITranslation> translations);
		ITranslation AddTranslation(ITranslation translation);
		ITranslation AddTranslation(string culture, string value);
		bool Any();
		void Clear();
		int Count
		{ get; }
		string CurrentValue
		{ get; }
		ITranslation FirstOrDefault();
		ITranslation FirstOrDefault(Func<ITranslation, bool> predicate);
		object Owner
		{ get; }
		bool RemoveTranslation(ITranslation translation);
		bool RemoveTranslation(string culture);
		IEnumerable<ITranslation> Translations
		{ get; }
		Guid? TranslationObjectId
		{ get; set; }
	}

	#endregion // ITranslationGroup
}
