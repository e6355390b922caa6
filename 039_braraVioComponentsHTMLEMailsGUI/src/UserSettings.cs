/*
 * Loads a user's three mail accounts (user, custom user and tenant) and selects the active one
 * from AccountType. AccountType is read from, and written to, the user's private property
 * "OSFM_AdressSource". The constructor reads that property, writing it back if it is missing or
 * unusable, and records the starting type. Callers can then change AccountType, call ChangeAccount
 * to pick the matching account and email, and use IsAccountChanged and ResetAccountType to track
 * whether the choice differs from the last saved state.
 */
using System.Linq;
using log4net;
using System.Reflection;
using System;
using Dbs = braraVio.Interop.DbServer;
using braraVio.Components.HTMLEMails.Setting;

namespace braraVio.Components.HTMLEMails.GUI
{
    public class UserSettings
    {
        private static readonly ILog _logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        private AccountTypes _startAccountType;
        
        public UserSettings(Dbs.Database odb, Dbs.User user)
        {
            Odb = odb;
            User = user;
            UserAccount = new Account("User", odb, user, false, false);
            CstmUserAccount = new Account("User", odb, user, true, false);
            TenantAccount = new Account("Tenant", odb, user, false, false);
            // User must already be assigned here, because ReadAdressSource may call
            // WriteAdressSource, which goes through User.
            AccountType = ReadAdressSource(user);
            // Captured after the read, so IsAccountChanged starts out false.
            _startAccountType = AccountType;
            ChangeAccount();
        }
        public Dbs.Database Odb { get; }
        public Dbs.User User { get; }
        public AccountTypes AccountType { get; set; }
        public Account UserAccount { get; }
        public Account CstmUserAccount { get; }
        public Account TenantAccount { get; }
        public Account Account { get; private set; }
        public string EMail { get; private set; }
        /// <summary>
        /// Calculate account and eMail
        /// </summary>
        public void ChangeAccount()
        {
            // Picks the property named after the enum value plus "Account": Tenant gives
            // TenantAccount. Each AccountTypes name needs a matching property, or GetProperty
            // returns null and this line throws.
            Account = typeof(UserSettings).GetProperty(AccountType.ToString() + "Account").GetValue(this) as Account;
            EMail = Account.EMail;
        }
        /// <summary>
        /// This property shows, if AccountType changed
        /// </summary>
        public bool IsAccountChanged => AccountType != _startAccountType;
        /// <summary>
        /// After closing User Settings Dialog
        /// reset StartAccountType for good continuing to buil diff
        /// </summary>
        public void ResetAccountType()
        {
            _startAccountType = AccountType;
        }
        /// <summary>
        /// Lese die eingestellte Adressquelle des Benutzers
        /// </summary>
        public AccountTypes ReadAdressSource(Dbs.User user)
        {
            try
            {
                const string propName = "OSFM_AdressSource";
                AccountTypes res = AccountTypes.Tenant;
                bool writeProps = true;
                // A missing property, a null value or non-numeric text all leave res at Tenant
                // with writeProps true, so Tenant is stored for next time.
                if (user.PrivateProperties.IsItem(propName))
                {
                    Dbs.Property properyItem = user.PrivateProperties[propName];
                    if(properyItem.Value != null)
                    {
                        string val = properyItem.Value.ToString();
                        int adressSource = 3;
                        if (int.TryParse(val.Trim(), out adressSource))
                        {
                            // The range check uses only the smallest and largest enum values. A
                            // number outside that range, such as "99", yields Tenant but clears
                            // writeProps, so the stored value is not replaced.
                            if (adressSource >= Enum.GetValues(typeof(AccountTypes)).Cast<int>().Min() &&
                                adressSource <= Enum.GetValues(typeof(AccountTypes)).Cast<int>().Max())
                            {
                                res = (AccountTypes)adressSource;
                            }
                            writeProps = false;
                        }
                    }
                }
                if (writeProps)
                {
                    /* Property doesn't exist.
                     * Original User adress from tenant account */
                    AccountType = res;
                    WriteAdressSource();
                }
                return res;
            }
            catch (Exception ex)
            {
                _logger.Error(MethodBase.GetCurrentMethod().Name + "()..." + ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Schreibt die Adressquelle
        /// </summary>
        public void WriteAdressSource()
        {
            try
            {
                const string propName = "OSFM_AdressSource";
                // The enum is stored as its integer value in text form, which is the format
                // ReadAdressSource parses back.
                string pv = ((int)AccountType).ToString();
                if (User.PrivateProperties.IsItem(propName))
                {
                    // An existing property is overwritten. Otherwise a new one is created, so
                    // repeated calls never add duplicates.
                    User.PrivateProperties[propName].Value = pv;
                }
                else
                {
                    User.PrivateProperties.Create(propName, pv);
                }
            }
            catch (Exception ex)
            {
                _logger.Error(MethodBase.GetCurrentMethod().Name + "()..." + ex.Message);
                throw;
            }
        }
    }
}
