using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Messages;
using braraVio.Data.Shared;
using braraVio.Licensing.Contracts;
using System;
using System.Configuration;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using System.Xml.XPath;

namespace braraVio.Licensing.Shared
{
	/// <summary>
	/// Initializes and returns instances of ILicensingContext from files and configurations
	/// </summary>
	public class LicensingContextFactory : ContextFactoryBase
	{
		/// <summary>
		/// Initializes an instance of ILicensingContext from a configuration
		/// </summary>
		/// <param name="configuration">Configuration context to initialize with</param>
		/// <param name="scope">Autofac lifetime scope to use (if not falling back on component factory)</param>
		/// <param name="userObjectId">Current user object identifier</param>
		/// <returns>Initialized instance of ILicensingContext with provider-specific type based on file</returns>
		public static ILicensingContextBase Create( XElement configuration, ILifetimeScope scope = null, Guid? userObjectId = null )
		{
			// ensure parameters are legal
			Guard.ArgumentNotNull( configuration, "Configuration" );

			// get the root element
			XElement licensingConfigurationElement = configuration.XPathSelectElement( "/braraVio/data/licensingContext" );
			// Both the missing element and the missing connectionString attribute raise the same
			// security-initialization error.
			if ( licensingConfigurationElement is null )
				throw new ConfigurationErrorsException( Resources.Fatal_FailedInitializingSecurity );

			// get the client type
			string provider = licensingConfigurationElement.Attribute( "provider" )?.Value;

			// get the connection string
			string connectionString = licensingConfigurationElement.Attribute( "connectionString" )?.Value;
			if ( connectionString is null )
				throw new ConfigurationErrorsException( Resources.Fatal_FailedInitializingSecurity );

			// if connection string is not an actual connection string, treat it as named parameter and search for it
			Regex validRegex = new Regex( ".*Data Source.*" );
            if ( !validRegex.IsMatch( connectionString ) )
            {
                // The first entry whose name matches exactly, case-sensitive, is used.
                XElement connectionStringsRoot = configuration.XPathSelectElements( "/braraVio/data/connectionStrings/add" ).FirstOrDefault( element => element.Attribute( "name" )?.Value == connectionString );
                if ( connectionStringsRoot is null )
                    throw new ConfigurationErrorsException( Resources.Fatal_ConfigConnectionStringMissing );

                connectionString = connectionStringsRoot.Attribute( "connectionString" )?.Value;
                // Unlike the attribute on licensingContext, which is only checked for null, an
                // empty resolved value is rejected here.
                if ( string.IsNullOrEmpty( connectionString ) )
                    throw new ConfigurationErrorsException( Resources.Fatal_ConfigConnectionStringMissing );
            }

			// create and return context
			return Create( connectionString, scope, userObjectId );
		}

		/// <summary>
		/// Initializes an instance of ILicensingContext from connection string
		/// </summary>
		/// <param name="connectionString">Connection string to use</param>
		/// <param name="scope">Autofac lifetime scope to use (if not falling back on component factory)</param>
		/// <param name="userObjectId">Current user object identifier</param>
		/// <returns>Initialized instance of ILicensingContext with provider-specific type based on file</returns>
		public static ILicensingContextBase Create( String connectionString, ILifetimeScope scope = null, Guid? userObjectId = null )
		{
			scope ??= ComponentFactory.CurrentScope.BeginLifetimeScope();
			// userObjectId is passed as Guid?, so the TypedParameter is typed Guid? and not Guid.
			ILicensingContextBase licensingContext = scope.Resolve<ILicensingContextBase>( new TypedParameter( typeof( string ), connectionString ), new TypedParameter( typeof( Guid ), userObjectId ) );
			// Scope is found by reflection because ILicensingContextBase is not known here to
			// expose it. Including NonPublic also allows a non-public Scope on other
			// implementations.
			PropertyInfo propertyInfo = licensingContext.GetType().GetProperty( "Scope", BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public );
			if ( propertyInfo == null )
				throw new MissingMemberException();

			// Hands the scope to the context, so the context disposes it. This includes a scope
			// the caller passed in.
			propertyInfo.SetValue( licensingContext, scope );
			return licensingContext;
		}

		/// <summary>
		/// Initializes an instance of ILicensingContext from a local file
		/// </summary>
		/// <param name="odbxFilepath">Path to the file to use</param>
		/// <param name="scope">Autofac lifetime scope to use (if not falling back on component factory)</param>
		/// <param name="assignToFactory">Whether the generated context should be assigned to the factory</param>
		/// <returns>Initialized instance of ILicensingContext with provider-specific type based on file</returns>
		public static ILicensingContextBase CreateFromFile( String odbxFilepath, ILifetimeScope scope = null, bool assignToFactory = true )
		{
			return CreateFromFile( odbxFilepath, null, scope, assignToFactory );
		}

		/// <summary>
		/// Initializes an instance of ILicensingContext from a local file
		/// </summary>
		/// <param name="odbxFilepath">Path to the file to use</param>
		/// <param name="userObjectId">Current user object identifier</param>
		/// <param name="scope">Autofac lifetime scope to use (if not falling back on component factory)</param>
		/// <param name="assignToFactory">Whether the generated context should be assigned to the factory</param>
		/// <returns>Initialized instance of ILicensingContext with provider-specific type based on file</returns>
		public static ILicensingContextBase CreateFromFile( string odbxFilepath, Guid? userObjectId, ILifetimeScope scope = null, bool assignToFactory = true )
		{
			ILicensingContextBase licensingContext = Create( GetConfigurationFromFile( odbxFilepath ).Root, scope, userObjectId );
			// The context is registered with the component factory only after it has been created
			// successfully.
			if ( licensingContext is null )
				throw new InvalidOperationException();

			if ( assignToFactory )
				ComponentFactory.AssignService( licensingContext );
			if ( assignToFactory )
				ComponentFactory.AssignService<ILicensingContext>( licensingContext );

			return licensingContext;
		}

		public static string GetConnectionStringFromConfiguration( XElement configuration )
		{
			return GetConnectionStringFromConfiguration( configuration, "/braraVio/data/licensingContext" );
		}

		public static string GetConnectionStringFromFile( String filepath )
		{
			return GetConnectionStringFromConfiguration( GetConfigurationFromFile( filepath ).Root );
		}
	}
}
