/*
 * Looks up a country's German name by its two-letter code through a context resolved from the
 * given provider's container.
 */
using System;
using System.Linq;
using Autofac;
using braraVio.Common.Diagnostics;
using braraVio.OrgDataFacade.Public;

namespace braraVio.OrgDataFacade.Model
{
	public class OrgDataCustomParser
	{
		#region Private fields

		private static readonly log4net.ILog _logger =
			log4net.LogManager.GetLogger(typeof(OrgDataCustomParser));

		#endregion

		private readonly IOrgDataProvider _provider;

		#region Public Methods

		/// <summary>
		/// The context is resolved from the passed provider on every call. No match returns null,
		/// while any exception is logged and turned into an empty string.
		/// </summary>
		public string LandName(string key, OrgDataProvider provider)
		{
			try
			{
				var name =
					provider.Container.Resolve<IOrgDataContext>()
						.Countries.Where(p => p.Iso2 == key)
						.Select(s => s.NameGerman)
						.FirstOrDefault();
				return name;
			}
			catch (Exception e)
			{
				_logger.Error(e, "FAILED executing LandName() with key = {0}", key);
				return string.Empty;
			}
		}

		#endregion

		public OrgDataCustomParser(IOrgDataProvider provider)
		{
			_provider = provider;
		}
	}
}
