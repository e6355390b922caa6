using braraVio.Interop.DbServer;

namespace braraVio.Components.HTMLEMails
{
      /// <summary>
      ///     Informationsklasse zur Datenbank und dem eingeloggten Benutzer.
      /// </summary>
      public class AccountInfos
      {
            /// <summary>
            ///   Gets or sets die Datenbankreferenz.
            /// </summary>
            /// <value>Die Datenbankreferenz</value>
            public Database OrgDB { get; set; }

            /// <summary>
            ///   Gets or sets ein Booleanwert, der die Check-In-Schnittstelle representiert.
            /// </summary>
            /// <value><c>true</c>, wenn das Programm über die C_TM-Schnittstelle geöffnet wurde, ansonsten <c>false</c>.</value>
            public bool IsCSTM { get; set; }

            /// <summary>
            ///   Gets or sets ein Booleanwert, der einen Benutzeraccount symbolisiert (Windows-Account).
            /// </summary>
            /// <value><c>true</c>, wenn ein Benutzeraccount eingloggt ist, ansonsten <c>false</c>.</value>
            public bool IsUserAccount { get; set; }

            /// <summary>
            ///   Gets or sets die Benutzerreferenz.
            /// </summary>
            /// <value>Benutzerreferenz.</value>
            public User User { get; set; }
      }
}
