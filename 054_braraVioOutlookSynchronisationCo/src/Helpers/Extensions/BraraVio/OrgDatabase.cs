/*
 * Helpers on a braraVio database: fetching a table while releasing the intermediate Tables
 * collection, resolving relative paths against the database file's folder, turning an add-on
 * licence check into a status value, and rebuilding an SQL connection string from selected keys.
 * The methods do not depend on each other.
 */
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.Common.Utilities;
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio
{
    public static class OrgDatabase
    {

        /// <summary>
        /// The Tables collection goes into a release pool that is disposed when the method returns;
        /// only the Table itself is handed back.
        /// </summary>
        public static Table GetTableWithCleanUp(this Database database, string name, IInstanceFactory factory)
        {
            using IComReleasePool comPool = factory.Create<IComReleasePool>();

            Tables tables = comPool.Infuse<Tables>(database is not null ? database.Tables : null);

            return tables[name];
        }



        /// <summary>
        /// Absolute paths are returned unchanged. A relative path is combined with the directory of
        /// the database file, so "Docs\a.pdf" beside a database in folder X becomes "X\Docs\a.pdf".
        /// Normalize applies Unicode normalization, not path normalization.
        /// </summary>
        public static string MapPathToDatabase(this Database database, string path)
        {
            Uri uri = new Uri(path, UriKind.RelativeOrAbsolute);
            if (!uri.IsAbsoluteUri)
            {
                FileInfo databaseWorkEnvironment = new FileInfo(database.FileName);
                return global::System.IO.Path.Combine(databaseWorkEnvironment.DirectoryName, path).Normalize();
            }

            return path;
        }

        public static AddOnLicenceStatus RequestAddOnLicenceStatus(this Database database, string addOnCode)
        {
            // Professional and Provider licence types count as valid for every add-on without any
            // licence lookup.
            if (database.LicenseType == OrgDbLicenseEnum.OrgDbLicenseProfessional || database.LicenseType == OrgDbLicenseEnum.OrgDbLicenseProvider)
            {
                return AddOnLicenceStatus.Valid;
            }

            try
            {
                License license = database.Licenses[addOnCode];
                // A missing licence entry means demo mode. Otherwise Login decides, and a
                // COMException from the lookup or the login is turned into a status below.
                if (license is null)
                {
                    return AddOnLicenceStatus.Demo;
                }
                license.Login();
                return AddOnLicenceStatus.Valid;
            }
            catch (COMException exception)
            {
                // Four specific COM error codes map to Invalid, NotActivatedForUser, Expired and
                // Demo, each with the exception attached. Code 0 counts as valid, and any other
                // code as Invalid.
                switch (exception.ErrorCode)
                {
                    case -2147217364:
                        AddOnLicenceStatus notFoundInvalid = AddOnLicenceStatus.Invalid;
                        notFoundInvalid.Exception = exception;
                        return notFoundInvalid;
                    case -2147217357:
                        AddOnLicenceStatus notInListInvalid = AddOnLicenceStatus.NotActivatedForUser;
                        notInListInvalid.Exception = exception;
                        return notInListInvalid;
                    case -2147217352:
                        AddOnLicenceStatus expired = AddOnLicenceStatus.Expired;
                        expired.Exception = exception;
                        return expired;
                    case -2147217344:
                        AddOnLicenceStatus noInstance = AddOnLicenceStatus.Demo;
                        noInstance.Exception = exception;
                        return noInstance;
                    case 0:
                        return AddOnLicenceStatus.Valid;
                    default:
                        AddOnLicenceStatus unknown = AddOnLicenceStatus.Invalid;
                        unknown.Exception = exception;
                        return unknown;
                }
            }
        }

        /// <summary>
        /// Starts with "Pooling=True;" and keeps only Password, User ID, Initial Catalog, Data
        /// Source and Integrated Security, with fixed key spelling. Keys match trimmed and
        /// case-insensitively, but values are copied untrimmed: "data source = srv;Provider=X"
        /// yields "Pooling=True;Data Source= srv;". Non-SQL databases cause an ArgumentException.
        /// </summary>
        public static string GetConnectionString(this Database database)
        {
            StringBuilder sb = new StringBuilder();
            if (database.TableType != OrgDbTableTypesEnum.OrgDbTableTypeSQL)
            {
                throw new ArgumentException("database table type must be sql");
            }

            string connectionString = database.ConnectionString;
            sb.Append("Pooling=True;");
            foreach (string pair in connectionString.Split(new char[] { ';' }))
            {
                if (!string.IsNullOrWhiteSpace(pair))
                {
                    string[] keyAndValue = pair.Split(new char[] { '=' });
                    // A pair whose value contains "=" splits into more than two parts and is
                    // dropped, as is any pair with a blank key or value.
                    if (keyAndValue.Length == 2 && !string.IsNullOrWhiteSpace(keyAndValue[0]) && !string.IsNullOrWhiteSpace(keyAndValue[1]))
                    {
                        switch (keyAndValue[0].Trim().ToUpper())
                        {
                            case "PASSWORD":
                                _ = sb.AppendFormat("Password={0};", keyAndValue[1]);
                                break;
                            case "USER ID":
                                _ = sb.AppendFormat("User ID={0};", keyAndValue[1]);
                                break;
                            case "INITIAL CATALOG":
                                _ = sb.AppendFormat("Initial Catalog={0};", keyAndValue[1]);
                                break;
                            case "DATA SOURCE":
                                _ = sb.AppendFormat("Data Source={0};", keyAndValue[1]);
                                break;
                            case "INTEGRATED SECURITY":
                                _ = sb.AppendFormat("Integrated Security={0};", keyAndValue[1]);
                                break;
                        }
                    }
                }
            }
            return sb.ToString();
        }
    }
}
