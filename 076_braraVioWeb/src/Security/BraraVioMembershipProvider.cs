/*
 * Validates a login by opening the user's OrgDb database rather than by checking stored
 * credentials. ValidateUser builds a fresh web session from the request items, takes a local
 * domain from the provider pool, gets an adapter with a new provider of the requested instance and
 * calls Open. A non-OK code releases the adapter and refuses; success caches the session and sets
 * the forms cookie. The remaining members return fixed values or throw NotSupportedException.
 */
using System;
using System.Collections.Specialized;
using System.Web;
using System.Web.Mvc;
using System.Web.Security;
using Autofac;
using braraVio.Common.Cache;
using braraVio.Common.Diagnostics;
using braraVio.OrgDataFacade.Public.Diagnostics;
using braraVio.Web.ComponentModel;
using braraVio.Web.Diagnostics;
using braraVio.Web.Provider;
using braraVio.Web.Public;
using log4net;

namespace braraVio.Web.Security
{
    /// <summary>
    /// The membership provider of the login (web.config's membership section): AccountController.Login
    /// puts the domain, the provider name and the licence type in the request's items; the user
    /// is valid when the provider of a new web session opens the OrgDb database as the user with
    /// that licence. A refusal puts the OrgDb error (088's OrgDataErrorCodes) in the items as
    /// "LogonErrorCode". A valid user's session is kept in the cache under the user name and the
    /// forms authentication cookie is set. The other members of a membership provider are not used.
    /// </summary>
    public class BraraVioMembershipProvider : MembershipProvider
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(BraraVioMembershipProvider));

        public override bool ValidateUser(string username, string password)
        {
            var context = HttpContext.Current;
            // A new session per attempt; controllers reach it only once it is cached below, so a
            // refused one is simply dropped.
            var session = WebApiApplication.Scope.Resolve<IBraraVioWebSession>();
            session.Username = username;
            // Plain casts: a missing item yields null, and an item of another type throws
            // InvalidCastException.
            session.RequestedProvider = (string)context.Items["providername"];
            session.LicenseType = (string)context.Items["license"];
            session.UserHostAddress = context.Request.UserHostAddress;

            int errorCode;
            try
            {
                // Only a local ProviderPoolItem is accepted; a null result or any other kind of
                // pool item becomes the exception that the catch below turns into a refusal.
                var domain = DependencyResolver.Current.GetService<IProviderPool>().Get((string)context.Items["domain"]) as ProviderPoolItem
                             ?? throw new BraraVioDataWebException($"Unknown domain '{context.Items["domain"]}'!");
                session.DomainInstance = domain;
                var adapter = domain.GetAdapter(session, session.RequestedProvider);
                // Open returns an OrgDataErrorCodes value as int; exceptions of other types from
                // the pool, GetAdapter or Open are not caught here and leave ValidateUser.
                errorCode = adapter.Provider.Open(username, password, session.LicenseType);
                // Hands the adapter back so the domain drops it from its active adapters and
                // disposes it; on success it stays registered under the session's id.
                if (errorCode != (int)OrgDataErrorCodes.ErrorOk)
                    domain.Release(adapter);
            }
            catch (BraraVioDataWebException ex)
            {
                _logger.Warn(ex.Message);
                // An unknown domain and an unknown provider name are both reported as
                // ErrorInvalidName.
                errorCode = (int)OrgDataErrorCodes.ErrorInvalidName;
            }

            if (errorCode != (int)OrgDataErrorCodes.ErrorOk)
            {
                _logger.Warn("Login of '{0}' to '{1}' refused: {2} ({3})", username, session.RequestedProvider, (OrgDataErrorCodes)errorCode, errorCode);
                // The bool result cannot carry the reason, so the code is left in the request
                // items for the caller.
                context.Items["LogonErrorCode"] = errorCode;
                return false;
            }

            // Keyed by the user name, which is where BraraVioWebController.CurrentSession looks it
            // up through User.Identity.Name on later requests.
            DependencyResolver.Current.GetService<IBraraVioCache>().Put(session, username);
            // false makes the cookie non-persistent, so it ends with the browser session.
            FormsAuthentication.SetAuthCookie(username, false);
            return true;
        }

        public override string ApplicationName { get; set; }

        public override bool EnablePasswordReset => false;

        public override bool EnablePasswordRetrieval => false;

        /// <summary>
        /// These throw when read, so code that inspects the password policy fails instead of
        /// getting a default.
        /// </summary>
        public override int MaxInvalidPasswordAttempts => throw new NotSupportedException();

        public override int MinRequiredNonAlphanumericCharacters => throw new NotSupportedException();

        public override int MinRequiredPasswordLength => throw new NotSupportedException();

        public override int PasswordAttemptWindow => throw new NotSupportedException();

        public override MembershipPasswordFormat PasswordFormat => throw new NotSupportedException();

        public override string PasswordStrengthRegularExpression => throw new NotSupportedException();

        public override bool RequiresQuestionAndAnswer => false;

        public override bool RequiresUniqueEmail => false;

        /// <summary>
        /// Account management is outside this provider; each of these members throws
        /// NotSupportedException.
        /// </summary>
        public override bool ChangePassword(string username, string oldPassword, string newPassword) => throw new NotSupportedException();

        public override bool ChangePasswordQuestionAndAnswer(string username, string password, string newPasswordQuestion, string newPasswordAnswer) => throw new NotSupportedException();

        public override MembershipUser CreateUser(string username, string password, string email, string passwordQuestion, string passwordAnswer, bool isApproved, object providerUserKey, out MembershipCreateStatus status) => throw new NotSupportedException();

        public override bool DeleteUser(string username, bool deleteAllRelatedData) => throw new NotSupportedException();

        public override MembershipUserCollection FindUsersByEmail(string emailToMatch, int pageIndex, int pageSize, out int totalRecords) => throw new NotSupportedException();

        public override MembershipUserCollection FindUsersByName(string usernameToMatch, int pageIndex, int pageSize, out int totalRecords) => throw new NotSupportedException();

        public override MembershipUserCollection GetAllUsers(int pageIndex, int pageSize, out int totalRecords) => throw new NotSupportedException();

        public override int GetNumberOfUsersOnline() => throw new NotSupportedException();

        public override string GetPassword(string username, string answer) => throw new NotSupportedException();

        public override MembershipUser GetUser(string username, bool userIsOnline) => throw new NotSupportedException();

        public override MembershipUser GetUser(object providerUserKey, bool userIsOnline) => throw new NotSupportedException();

        public override string GetUserNameByEmail(string email) => throw new NotSupportedException();

        public override string ResetPassword(string username, string answer) => throw new NotSupportedException();

        public override bool UnlockUser(string userName) => throw new NotSupportedException();

        public override void UpdateUser(MembershipUser user) => throw new NotSupportedException();
    }
}
