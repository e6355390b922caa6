using System;
using braraVio.Interop.DbServer;

namespace braraVio.AddOns.VisiCard{
    /// <summary>
    /// The VisiCard add-on licence: the database's licence is asked for the add-on's feature code.
    /// Until a database is handed over, and when asking fails, the state is LOGIN_Error.
    /// </summary>
    class LicenseHelper{
        public static string _sLicenseName = "OSVISICARD";
        public static LOGIN_TYPE _AddOnLicenseState = LOGIN_TYPE.LOGIN_Error;
        public static Boolean _braraVioAddOnLicenseOK = false;

        public static Boolean CheckAddOnLicenseOK(Database db){
            try{
                _braraVioAddOnLicenseOK = db != null && db.get_LicenseHasFeature(_sLicenseName);
                _AddOnLicenseState = db == null ? LOGIN_TYPE.LOGIN_Error
                    : _braraVioAddOnLicenseOK ? LOGIN_TYPE.LOGIN_AddOnOK : LOGIN_TYPE.LOGIN_NoLic;
            }
            catch (Exception){
                _braraVioAddOnLicenseOK = false;
                _AddOnLicenseState = LOGIN_TYPE.LOGIN_Error;
            }
            return _braraVioAddOnLicenseOK;
        }
    }
}
