namespace braraVio.OrgDataFacade.Public.Diagnostics {
  /// <summary>
  /// Error codes returned by the login, licence and data layers. The numeric values are part of the
  /// contract and must not be renumbered.
  /// </summary>
  public enum OrgDataErrorCodes {
    /// <summary>
    /// Keine Fehler gemeldet.
    /// </summary>
    ErrorOk = 0,

    /// <summary>
    /// Es sind nicht genügend Sitzungsarten zugeordnet.
    /// </summary>
    ErrorNoModeSessions = 4142,

    /// <summary>
    /// Die Anmeldung ist mit folgenden Fehlern fehlgeschlagen:
    /// Der Benutzername enthält unzulässige Zelchen
    /// </summary>
    ErrorInvalidUsername = 4144,

    /// <summary>
    /// Das Passwort kann nicht leer sein.
    /// </summary>
    ErrorInvalidPassword = 4145,

    /// <summary>
    /// Das Passwort ist nicht korrekt..
    /// </summary>
    ErrorWrongPassword = 4146,

    /// <summary>
    /// Der Anwender ist inaktiv.
    /// </summary>
    ErrorInactiveUser = 4147,

    /// <summary>
    /// Für das Öffnen der Datenbank werden Administratorrechte benötigt.
    /// </summary>
    ErrorAdminRightsRequired = 4148,

    /// <summary>
    /// Es sind zu viele Benutzer an der Datenbank angemeldet.
    /// </summary>
    ErrorTooManyUsers = 4149,

    /// <summary>
    /// Der Anwender ist mit Administratorrechten an der Datenbank angemeldet.
    /// </summary>
    ErrorPassiveAdminUser = 4150,

    /// <summary>
    /// Der Anwender ist bereits angemeldet.
    /// </summary>
    ErrorUserLoggedOn = 4151,

    /// <summary>
    /// Die Lizenz für diese Software ist abgelaufen.
    /// </summary>
    ErrorLicenseExpired = 4152,

    /// <summary>
    /// Die gewünschte Komponenten ist in der verfügbaren Lizenz nicht enthalten.
    /// </summary>
    ErrorLicenseFeatureMissing = 4153,

    /// <summary>
    /// Der Datensatz wird noch verwendet und kann daher nicht gelöscht werden.
    /// </summary>
    ErrorCantDeleteObject = 4154,

    /// <summary>
    /// Die Anfrage wurde abgebrochen, da gleichzeitig ein anderer Anwender an der Datenbank Änderungen durchführt.
    /// </summary>
    ErrorMustnotTransact = 4155,

    /// <summary>
    /// Methode AnonymousLogin wurde aufgerufen, obwohl bereits ein anderer Anwender mit diesem RefCounter aktiv eingeloggt ist.
    /// </summary>
    ErrorInactiveUserInOtherSession = 4156,

    /// <summary>
    /// Es wurde versucht, mehr Benutzer anzumelden als lizenziert.
    /// </summary>
    ErrorTooManyConcurrentUsers = 4157,

    /// <summary>
    /// Dem Anwender ist keine konkurrente Lizenz zugewiesen.
    /// </summary>
    ErrorNoConcurrentUsers = 4158,

    /// <summary>
    /// Der Anwender hat einen Anmeldefehler verursacht. Die Administratorrechte können daher nur ausgeschaltet werden.
    /// </summary>
    ErrorCantChangeAdminRightsForActiveUser = 4159,

    /// <summary>
    /// Das gesuchte Objekt wurde nicht gefunden.
    /// </summary>
    ErrorObjectNotFound = 4160,

    /// <summary>
    /// Die Datenbank ist nicht von dieser Softwareinstallation.
    /// </summary>
    ErrorWrongSerialNumber = 4161,

    /// <summary>
    /// Diese Komponente ist als optionales Produkt nicht lizenziert.
    /// </summary>
    ErrorAddonLicenseMissing = 4162,

    /// <summary>
    /// Es wurde versucht, mehr permanente Anwender anzulegen als lizenziert.
    /// </summary>
    ErrorTooManyPermanentUsers = 4163,

    /// <summary>
    /// Der angegebene Name ist ungültig.
    /// </summary>
    ErrorInvalidName = 4176,

    /// <summary>
    /// Die Demoversion ist abgelaufen.
    /// Es können keine weiteren Features angefordert werden.
    /// </summary>
    ErrorNoMoreLeases = 8193,

    /// <summary>
    /// Die Demoversion ist abgelaufen.
    /// </summary>
    ErrorDomainExpired = 8193,
  }
}
