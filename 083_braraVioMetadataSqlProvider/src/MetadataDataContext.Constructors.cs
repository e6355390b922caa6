/*
 * Builds a metadata data context on SharedDataContext, taking the connection string and current
 * user id from the caller or from services resolved through ComponentFactory. The parameterless
 * constructor reads both from registered services and so needs a metadata context and a security
 * facade to be resolvable.
 */
using System;
using Autofac;
using log4net;
using Microsoft.EntityFrameworkCore;
using braraVio.Common;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Data.SqlProvider;
using braraVio.Metadata.Contracts;
using braraVio.Security.Contracts;

namespace braraVio.Metadata.SqlProvider
{
	public partial class MetadataDataContext : SharedDataContext
	{
		#region fields

		private static readonly ILog _logger = LoggerExtensions.Logger(typeof(MetadataDataContext));

		#endregion

		#region constructors

		/// <summary>
		/// Reads the connection string from ISharedMetadataContext and the user id from whichever
		/// security facade SecurityFacade finds.
		/// </summary>
		protected MetadataDataContext() : this(ComponentFactory.GetService<ISharedMetadataContext>().ConnectionString, SecurityFacade.CurrentUser.ObjectId)
		{
		}

		public MetadataDataContext(string connectionString) : base(connectionString)
		{
		}

		/// <summary>
		/// Takes the connection string from IMetadataContext, not ISharedMetadataContext as the
		/// parameterless constructor does.
		/// </summary>
		public MetadataDataContext(Guid currentUserObjectId) : base(ComponentFactory.GetService<IMetadataContext>().ConnectionString, currentUserObjectId)
		{
		}

		public MetadataDataContext(string connectionString, Guid currentUserObjectId) : base(connectionString, currentUserObjectId)
		{
		}

		#endregion

		#region properties

		private static ISecurityDataFacade SecurityFacade
		{
			get
			{
				// Checks registrations in order: ISecurityDataFacade itself, then
				// ISharedSecurityContext, then ISecurityContext, throwing
				// OrgInitializationException when none is registered.
				if (!ComponentFactory.HasService<ISecurityDataFacade>())
				{
					if (!ComponentFactory.HasService<ISharedSecurityContext>())
					{
						if (!ComponentFactory.HasService<ISecurityContext>())
						{
							throw new OrgInitializationException();
						}

						return ComponentFactory.GetService<ISecurityContext>().SecurityDataFacade;
					}

					return ComponentFactory.GetService<ISharedSecurityContext>().SecurityDataFacade;
				}

				return ComponentFactory.GetService<ISecurityDataFacade>();
			}
		}

		#endregion
	}
}
