/*
 * Holds the SMTP sender settings of one account and moves them between these properties and the
 * server database. The source is either a record of the tenant table or a user's private or public
 * property collection. Both constructors first reset every setting through
 * InitializeGlobalVariables. The full constructor then checks the database, stores its arguments
 * and fills the properties through ReadAccountData, which picks one reader from Type and IsCstm.
 * Save uses the same Type and IsCstm pair to choose the matching writer, so an instance writes
 * back to the source it was read from unless either property is changed in between. The indexer
 * supplies per-field error messages for data binding, and the static DeleteUserProperties removes
 * the eleven OSFM_ entries from a user.
 */
using log4net;
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Reflection;
using Odb = braraVio.Interop.DbServer;

namespace braraVio.Components.HTMLEMails.Setting
{
    /// <summary>
    /// Class Account: Klasse für Konto-Einstellungen.
    /// </summary>
    public class Account : ICloneable, IDataErrorInfo
    {
        /// <summary>
        /// Logger für diese Klasse.
        /// </summary>
        private static readonly ILog _logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Environment Tabelle mit BraraVio-Server-Mandanten.
        /// </summary>
        public Odb.Table TenantTable { get; set; }

        /// <summary>
        /// Environment Datenbank mit BraraVio-Server.
        /// </summary>
        public Odb.Database Odb { get; set; }

        /// <summary>
        /// Gibt an ob ausgewähter BraraVio-Server-Mandant.
        /// </summary>
        public bool IsSelectedTenant { get; set; }

        /// <summary>
        /// BraraVio-Server-Benutzer
        /// </summary>
        public Odb.User User { get; set; }

        /// <summary>
        /// Gibt den BraraVio-Server-Einstellungstyp an: Mandant/Benutzer.
        /// </summary>
        public string Type { get; set; }

        /// <summary>
        /// Gibt flag an, ob Mandant/Benutzer angepasst.
        /// </summary>
        public bool IsCstm { get; set; }

        /// <summary>
        /// SMTP Einstellung: "OSFM_EMail"
        /// </summary>
        public string EMail { get; set; }

        /// <summary>
        /// SMTP Einstellung: "OSFM_DisplayName"
        /// </summary>
        public string DisplayName { get; set; }

        /// <summary>
        /// SMTP Einstellung: "OSFM_User"
        /// </summary>
        public string UserName { get; set; }

        /// <summary>
        /// SMTP Einstellung: "OSFM_MailServer"
        /// </summary>
        public string MailServer { get; set; }

        /// <summary>
        /// SMTP Einstellung: "OSFM_PasswordHash"
        /// </summary>
        public string OSFM_PasswordHash { get; set; }

        /// <summary>
        /// SMTP Einstellung: "OSFM_StartTLS"
        /// </summary>
        public bool StartTls { get; set; }

        /// <summary>
        /// SMTP Einstellung: "OSFM_UseSSL"
        /// </summary>
        public bool UseSsl { get; set; }

        /// <summary>
        /// SMTP Einstellung: "OSFM_IgnoreInvalidCert"
        /// </summary>
        public bool IgnoreInvalidCert { get; set; }

        /// <summary>
        /// SMTP Einstellung: "OSFM_SmtpAuthMethod"
        /// </summary>
        public string SmtpAuthMethod { get; set; }

        /// <summary>
        /// SMTP Einstellung: "OSFM_Port"
        /// </summary>
        public int Port { get; set; }
        
        /// <summary>
        /// SMTP Einstellung: "OSFM_Domain"
        /// </summary>
        public string Domain { get; set; }

        /// <summary>
        /// Objektbezogener Fehler; wird nicht verwendet.
        /// </summary>
        public string Error => null;

        /// <summary>
        /// Gibt an, ob im Dialog vor dem Speichern weitere Prüfungen notwendig sind.
        /// </summary>
        public bool IsValidationError => this["EMail"] != null || this["MailServer"] != null ||
                                         this["User"] != null || this["Port"] != null || this["Domain"] != null;

        #region Constructors

        /// <summary>
        /// Initialisiert eine neue Instanz der <see cref="Account"/> Klasse.
        /// </summary>
        public Account()
        {
            // Creates an account with only the reset values: no database, no user, Type "Tenant",
            // Port 0 and an empty authentication method, and nothing is read.
            InitializeGlobalVariables();
        }    

        /// <summary>
        /// Initialisiert eine neue Instanz der <see cref="Account"/> Klasse.
        /// </summary>
        /// <param name="type"></param>
        /// <param name="odb"></param>
        /// <param name="user"></param>
        /// <param name="isCstm"></param>
        /// <param name="isSelectedTenant"></param>
        public Account(string type, Odb.Database odb, Odb.User user, bool isCstm = false, bool isSelectedTenant = false)
        {
            // Resetting first means each early return below leaves the object in the same state as
            // the parameterless constructor, with Odb still null and nothing read.
            InitializeGlobalVariables();

            //1. Parameter Prüfung
            if (odb == null) return;
            // A user account needs a user object because all its reads and writes go through
            // User's property collections; a tenant account accepts a null user.
            if (type == "User" && user == null) return;

            //2. Vorbereiten für Account-Einstellungen Environment
            if (!odb.Tables.IsItem(GlobalConst.OsmdMandanten)) return;
            // The tenant table must exist for both types, and for a tenant account it must also
            // not report Eof, since ReadFromTenantFieldValue reads field values from it.
            if (type == "Tenant" && odb.Tables[GlobalConst.OsmdMandanten].Eof) return;

            // Arguments are stored only after every check has passed, so ReadAccountData never
            // runs on a partly configured instance.
            Type = type;
            Odb = odb;
            IsSelectedTenant = isSelectedTenant;
            User = user;
            IsCstm = isCstm;
            TenantTable = odb.Tables[GlobalConst.OsmdMandanten];

            //3. Account-Einstellungen lesen
            ReadAccountData();
        }

        #endregion Constructors
 
        /// <summary>
        /// Clone.
        /// </summary>
        /// <returns></returns>
        public object Clone()
        {
            // MemberwiseClone makes a shallow copy: Odb, User and TenantTable refer to the same
            // objects as in the original, while changing a string, bool or int property on the
            // copy leaves the original unchanged.
            return MemberwiseClone();
        }

        /// <summary>
        /// Speichert die SMTP Einstellungen.
        /// </summary>
        public void Save()
        {
            // Type and IsCstm select the same target that ReadAccountData read from; a Type other
            // than "Tenant" or "User" writes nothing.
            switch (Type)
            {
                case "Tenant":
                    WriteInTenantTable();
                    break;
                case "User":
                    // IsCstm true writes to the user's private properties, false to the public
                    // ones.
                    if (IsCstm)
                        WriteInUserPrivateProperties();
                    else 
                        WriteInUserPublicProperties();
                    break;
            }
        }

        #region Implementation of IDataErrorInfo

        /// <summary>
        ///     Implementation of IDataErrorInfo
        /// </summary>
        /// <param name="columnName"></param>
        /// <returns></returns>
        public string this[string columnName]
        {
            get
            {
                // Stays null when the named value is valid or the name is not one of the five
                // handled here; IsValidationError tests exactly these five names for a non-null
                // message.
                string result = null;

                switch (columnName)
                {
                    case "EMail":
                        if (!new EmailAddressAttribute().IsValid(EMail))
                            result = "Bitte geben Sie eine gültige E-Mail-Adresse ein.";
                        break;
                    case "MailServer":
                        if (string.IsNullOrEmpty(MailServer))
                            result = "Bitte geben Sie den Mail-Server ein.";
                        break;
                    // The binding name "User" checks the UserName property, not the User object.
                    case "User":
                        if (string.IsNullOrEmpty(UserName))
                            result = "Bitte geben Sie den Benutzername ein.";
                        break;
                    case "Port":
                        // The range is inclusive, so 0 and 65535 pass while -1 or 70000 return the
                        // message.
                        if (Port < 0 || Port > 65535)
                            result = "Bitte geben Sie einen gültigen Port zwischen 0 und 65535 ein.";
                        break;
                    case "Domain":
                        // Domain is only required when the authentication method equals NTLM; a
                        // value of only spaces, such as "   ", trims to nothing and counts as
                        // missing.
                        if (SmtpAuthMethod == GlobalConst.Ntlm && string.IsNullOrEmpty(Domain.Trim(' ')))
                            result = "Bitte geben Sie die Windows-Domäne ein.";
                        break;
                }

                return result;
            }
        }

        #endregion

        /// <summary>
        /// Mailserver-Einstellungen lesen.
        /// </summary>
        private void ReadAccountData()
        {
            // One reader is chosen here so that all eleven settings below come from the same
            // source: the tenant table, or the user's private or public properties.
            Func<string, object> readMethod = null;
            switch (Type)
            {
                case "Tenant":
                    readMethod = ReadFromTenantFieldValue;
                    break;
                case "User":
                    if (IsCstm)
                        readMethod = ReadFromUserPrivatePropertyValue;
                    else
                        readMethod = ReadFromUserPublicPropertyValue;
                    break;
            }

            // Each value is cast with as and replaced by a default when the source returned null
            // or a value of another type, so missing text entries read as empty strings and
            // missing flags as false.
            EMail = readMethod(@"OSFM_EMail") as string ?? "";
            DisplayName = readMethod(@"OSFM_DisplayName") as string ?? "";
            UserName = readMethod(@"OSFM_User") as string ?? "";
            MailServer = readMethod(@"OSFM_MailServer") as string ?? "";
            OSFM_PasswordHash = readMethod(@"OSFM_PasswordHash") as string ?? "";
            StartTls = readMethod(@"OSFM_StartTLS") as bool? ?? false;
            UseSsl = readMethod(@"OSFM_UseSSL") as bool? ?? false;
            IgnoreInvalidCert = readMethod(@"OSFM_IgnoreInvalidCert") as bool? ?? false;
            // A null or non-string authentication method reads as "Auto", whereas
            // InitializeGlobalVariables leaves it empty; an empty string returned by the tenant
            // lookup stays empty.
            SmtpAuthMethod = readMethod(@"OSFM_SmtpAuthMethod") as string ?? GlobalConst.Auto;
            // Only a boxed int is accepted: a missing entry, or a tenant lookup that found no row
            // and returned an empty string, yields DefaultPort 25.
            Port = readMethod(@"OSFM_Port") as int? ?? GlobalConst.DefaultPort;
            Domain = readMethod(@"OSFM_Domain") as string ?? "";
        }

        /// <summary>
        /// SMTP-Einstellung in dem BraraVio-Server-Benutzer User Private Property speichern.
        /// </summary>
        private void WriteInUserPrivateProperties()
        {
            // Entries are written one after another; if one write throws, the exception propagates
            // and the entries after it are not attempted.
            WriteInUserPrivateProperty(@"OSFM_EMail", EMail);
            WriteInUserPrivateProperty(@"OSFM_DisplayName", DisplayName);
            WriteInUserPrivateProperty(@"OSFM_User", UserName);
            WriteInUserPrivateProperty(@"OSFM_MailServer", MailServer);
            WriteInUserPrivateProperty(@"OSFM_PasswordHash", OSFM_PasswordHash);
            WriteInUserPrivateProperty(@"OSFM_StartTLS", StartTls);
            WriteInUserPrivateProperty(@"OSFM_UseSSL", UseSsl);
            WriteInUserPrivateProperty(@"OSFM_IgnoreInvalidCert", IgnoreInvalidCert);
            WriteInUserPrivateProperty(@"OSFM_SmtpAuthMethod", SmtpAuthMethod);
            WriteInUserPrivateProperty(@"OSFM_Port", Port);
            WriteInUserPrivateProperty(@"OSFM_Domain", Domain);
        }

        /// <summary>
        /// SMTP-Einstellung in dem BraraVio-Server-Benutzer User Public Property speichern.
        /// </summary>
        private void WriteInUserPublicProperties()
        {
            WriteInUserPublicProperty(@"OSFM_EMail", EMail);
            WriteInUserPublicProperty(@"OSFM_DisplayName", DisplayName);
            WriteInUserPublicProperty(@"OSFM_User", UserName);
            WriteInUserPublicProperty(@"OSFM_MailServer", MailServer);
            WriteInUserPublicProperty(@"OSFM_PasswordHash", OSFM_PasswordHash);
            WriteInUserPublicProperty(@"OSFM_StartTLS", StartTls);
            WriteInUserPublicProperty(@"OSFM_UseSSL", UseSsl);
            WriteInUserPublicProperty(@"OSFM_IgnoreInvalidCert", IgnoreInvalidCert);
            WriteInUserPublicProperty(@"OSFM_SmtpAuthMethod", SmtpAuthMethod);
            WriteInUserPublicProperty(@"OSFM_Port", Port);
            WriteInUserPublicProperty(@"OSFM_Domain", Domain);
        }

        /// <summary>
        /// SMTP-Einstellung in dem BraraVio-Server-Benutzer User Private Property.
        /// </summary>
        /// <param name="propName"></param>
        /// <param name="propValue"></param>
        private void WriteInUserPrivateProperty(string propName, object propValue)
        {
            try
            {
                // An existing name has its Value replaced; for a new name the cast to dynamic lets
                // Create's overload be chosen at run time from the actual string, bool or int
                // instead of from object.
                var odbProperties = User.PrivateProperties;

                if (odbProperties.IsItem(propName))
                    odbProperties[propName].Value = propValue;
                else
                    odbProperties.Create(propName, (dynamic)propValue);
            }
            catch (Exception ex)
            {
                // Logs the method name and the message, then throw; rethrows the same exception
                // with its stack trace, so the caller of Save sees the failure.
                _logger.Error(MethodBase.GetCurrentMethod().Name + @"()..." + ex.Message);
                throw;
            }
        }

        /// <summary>
        /// SMTP-Einstellung in dem BraraVio-Server-Benutzer User Public Property.
        /// </summary>
        /// <param name="propName"></param>
        /// <param name="propValue"></param>
        private void WriteInUserPublicProperty(string propName, object propValue)
        {
            try
            {
                // Same update-or-create rule as WriteInUserPrivateProperty, applied to the user's
                // public collection.
                var odbProperties = User.PublicProperties;

                if (odbProperties.IsItem(propName))
                    odbProperties[propName].Value = propValue;
                else
                    odbProperties.Create(propName, (dynamic)propValue);
            }
            catch (Exception ex)
            {
                _logger.Error(MethodBase.GetCurrentMethod().Name + @"()..." + ex.Message);
                throw;
            }
        }

        /// <summary>
        /// SMTP-Einstellung in der BraraVio-Server-Mandanten-Tabelle speichern.
        /// </summary>
        private void WriteInTenantTable()
        {
            // Each field is assigned only if the tenant table has a column of that name; missing
            // columns are skipped without error, so a table lacking, for example, OSFM_Domain
            // still receives the other ten values.
            if (TenantTable.Fields.IsItem("OSFM_EMail"))
                TenantTable.Fields["OSFM_EMail"].Value = EMail;
            if (TenantTable.Fields.IsItem("OSFM_DisplayName"))
                TenantTable.Fields["OSFM_DisplayName"].Value = DisplayName;
            if (TenantTable.Fields.IsItem("OSFM_User"))
                TenantTable.Fields["OSFM_User"].Value = UserName;
            if (TenantTable.Fields.IsItem("OSFM_MailServer"))
                TenantTable.Fields["OSFM_MailServer"].Value = MailServer;
            if (TenantTable.Fields.IsItem("OSFM_PasswordHash"))
                TenantTable.Fields["OSFM_PasswordHash"].Value = OSFM_PasswordHash;
            if (TenantTable.Fields.IsItem("OSFM_StartTLS"))
                TenantTable.Fields["OSFM_StartTLS"].Value = StartTls;
            if (TenantTable.Fields.IsItem("OSFM_UseSSL"))
                TenantTable.Fields["OSFM_UseSSL"].Value = UseSsl;
            if (TenantTable.Fields.IsItem("OSFM_IgnoreInvalidCert"))
                TenantTable.Fields["OSFM_IgnoreInvalidCert"].Value = IgnoreInvalidCert;
            if (TenantTable.Fields.IsItem("OSFM_SmtpAuthMethod"))
                TenantTable.Fields["OSFM_SmtpAuthMethod"].Value = SmtpAuthMethod;
            if (TenantTable.Fields.IsItem("OSFM_Port"))
                TenantTable.Fields["OSFM_Port"].Value = Port;
            if (TenantTable.Fields.IsItem("OSFM_Domain"))
                TenantTable.Fields["OSFM_Domain"].Value = Domain;

            // Write is called once, after all assignments above.
            TenantTable.Write();
        }

        /// <summary>
        /// SMTP-Einstellungsfeld aus der ausgewählten BraraVio-Server-Mandanten-Tabelle.
        /// </summary>
        /// <param name="fieldName"></param>
        /// <returns></returns>
        private object ReadFromTenantFieldValue(string fieldName)
        {
            // Yields null when the selected-tenant path finds nothing, but an empty string when
            // the filtered lookup finds no row; ReadAccountData maps both to false or DefaultPort
            // for flags and the port.
            object result = null;

            //ausgewählten Mandanten
            if (IsSelectedTenant) 
            {
                // With IsSelectedTenant the value comes from TenantTable's fields directly; a
                // missing column or a null value leaves the result null.
                if (TenantTable.Fields.IsItem(fieldName))
                {
                    var odbField = TenantTable.Fields[fieldName];

                    if (odbField.Value != null)
                        result = odbField.Value;
                }
            }
            else
            {
                // Otherwise the row is looked up by filter; for fieldName "OSFM_Port" this request
                // reads "OSMD_Mandanten->OSFM_Port".
                var requestMandantenFieldValue = Odb.Parser
                    .CreateRequest($"{GlobalConst.OsmdMandanten}->{fieldName}");

                Array requestFields = new[] { requestMandantenFieldValue };

                // The active tenant's OrgName is evaluated in the preferred mode and placed in
                // quotes in a condition of the form OSMD_Mandanten->OrgName="...", which restricts
                // GetValues to that tenant.
                var requestOrgName = Odb.Parser.CreateRequest(@"ActiveTenant()")
                    .Evaluate(Odb::OrgDbFieldEvalModesEnum.oev_Preferred);

                var filterStatement = $@"{GlobalConst.OsmdMandanten}->OrgName=""{requestOrgName}""";

                var requestFilter = Odb.Parser
                    .CreateRequest(filterStatement);

                var values = TenantTable.GetValues(ref requestFields, varPrqCondition: requestFilter);

                // Only the element at index 0,0 is used, and only when the second dimension of the
                // returned array is not empty.
                if (values.GetLength(1) > 0)
                    result = values.GetValue(0, 0);
                else
                    result = string.Empty;
            }

            return result;
        }

        /// <summary>
        /// SMTP-Einstellungsfeld aus dem BraraVio-Server-Benutzer User Property.
        /// </summary>
        /// <param name="propertyName"></param>
        /// <param name="properties"></param>
        /// <returns></returns>
        private object ReadFromUserPropertyValue(string propertyName, Odb.Properties properties)
        {
            // A missing entry and an entry with a null Value both give null, which ReadAccountData
            // replaces with its defaults.
            object result = null;

            //User Private Property
            if (properties.IsItem(propertyName))
            {
                var odbUserProperty = properties[propertyName];

                if (odbUserProperty.Value != null)
                    result = odbUserProperty.Value;
            }

            return result;
        }

        /// <summary>
        /// SMTP-Einstellungsfeld aus dem BraraVio-Server-Benutzer User Private Property.
        /// </summary>
        /// <param name="propertyName"></param>
        /// <returns></returns>
        private object ReadFromUserPrivatePropertyValue(string propertyName)
        {
            // Reader used by ReadAccountData when IsCstm is true.
            return ReadFromUserPropertyValue(propertyName, User.PrivateProperties);
        }

        /// <summary>
        /// SMTP-Einstellungsfeld aus dem BraraVio-Server-Benutzer User Public Property.
        /// </summary>
        /// <param name="propertyName"></param>
        /// <returns></returns>
        private object ReadFromUserPublicPropertyValue(string propertyName)
        {
            // Reader used by ReadAccountData when IsCstm is false.
            return ReadFromUserPropertyValue(propertyName, User.PublicProperties);
        }

        /// <summary>
        /// SMTP-Einstellungswerte aus dem BraraVio-Server-Benutzer löschen.
        /// </summary>
        /// <param name="user"></param>
        /// <param name="isCstm"></param>
        public static void DeleteUserProperties(Odb.User user, bool isCstm = false)
        {
            // Static, so it needs only the user object; isCstm picks the private or the public
            // collection, and tenant table values are not touched.
            if (isCstm)
            {
                DeleteUserPrivateProperty(user, @"OSFM_EMail");
                DeleteUserPrivateProperty(user, @"OSFM_DisplayName");
                DeleteUserPrivateProperty(user, @"OSFM_User");
                DeleteUserPrivateProperty(user, @"OSFM_MailServer");
                DeleteUserPrivateProperty(user, @"OSFM_PasswordHash");
                DeleteUserPrivateProperty(user, @"OSFM_StartTLS");
                DeleteUserPrivateProperty(user, @"OSFM_UseSSL");
                DeleteUserPrivateProperty(user, @"OSFM_IgnoreInvalidCert");
                DeleteUserPrivateProperty(user, @"OSFM_SmtpAuthMethod");
                DeleteUserPrivateProperty(user, @"OSFM_Port");
                DeleteUserPrivateProperty(user, @"OSFM_Domain");
            }
            else
            {
                DeleteUserPublicProperty(user, @"OSFM_EMail");
                DeleteUserPublicProperty(user, @"OSFM_DisplayName");
                DeleteUserPublicProperty(user, @"OSFM_User");
                DeleteUserPublicProperty(user, @"OSFM_MailServer");
                DeleteUserPublicProperty(user, @"OSFM_PasswordHash");
                DeleteUserPublicProperty(user, @"OSFM_StartTLS");
                DeleteUserPublicProperty(user, @"OSFM_UseSSL");
                DeleteUserPublicProperty(user, @"OSFM_IgnoreInvalidCert");
                DeleteUserPublicProperty(user, @"OSFM_SmtpAuthMethod");
                DeleteUserPublicProperty(user, @"OSFM_Port");
                DeleteUserPublicProperty(user, @"OSFM_Domain");
            }
        }

        /// <summary>
        /// SMTP-Einstellungswert löschen.
        /// </summary>
        /// <param name="propertyName"></param>
        /// <param name="properties"></param>
        private static void DeleteUserProperty(string propertyName, Odb.Properties properties)
        {
            // user private/public property
            if (properties.IsItem(propertyName))
            {
                // Absent names are skipped, so deleting settings that were never saved, or
                // deleting twice, does nothing for those names.
                var odbUserProperty = properties[propertyName];

                odbUserProperty.Drop();
            }
        }

        /// <summary>
        /// SMTP-Einstellungswert aus dem BraraVio-Server-Benutzer User Private Property löschen.
        /// </summary>
        /// <param name="user"></param>
        /// <param name="propertyName"></param>
        private static void DeleteUserPrivateProperty(Odb.User user, string propertyName)
        {
            DeleteUserProperty(propertyName, user.PrivateProperties);
        }

        /// <summary>
        /// SMTP-Einstellungswert aus dem BraraVio-Server-Benutzer User Public Property löschen.
        /// </summary>
        /// <param name="user"></param>
        /// <param name="propertyName"></param>
        private static void DeleteUserPublicProperty(Odb.User user, string propertyName)
        {
            DeleteUserProperty(propertyName, user.PublicProperties);
        }

        /// <summary>
        /// Globale Accountvariablen initialisieren.
        /// </summary>
        private void InitializeGlobalVariables()
        {
            // Both constructors call this first; Odb is cleared and Type set to "Tenant", while
            // TenantTable, User and IsSelectedTenant keep their initial null and false.
            Odb = null;
            Type = @"Tenant";
            IsCstm = false;
            EMail = string.Empty;
            DisplayName = string.Empty;
            UserName = string.Empty;
            MailServer = string.Empty;
            OSFM_PasswordHash = string.Empty;
            StartTls = false;
            UseSsl = false;
            IgnoreInvalidCert = false;
            SmtpAuthMethod = string.Empty;
            Port = 0;
            Domain = string.Empty;
        }
    }
}
