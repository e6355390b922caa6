/*
 * Tests Login on SharedMetadataContext against a mocked shared security context in which alice is
 * the current user and only bob with "secret" is accepted. A wrong password is expected to raise
 * UnauthorizedAccessException. A correct one returns the context itself and leaves the facade's
 * InstanceId in the session's MetadataIntanceId. The facade reaches the context through the
 * lifetime scope set as its Scope.
 */
using System;
using System.Net;
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using braraVio.Security.Contracts;
using Moq;
using Xunit;

namespace braraVio.Metadata.Tests
{
    public class SharedMetadataContextTests
    {
        /// <summary>
        /// Mock.Of with this predicate yields an IUser whose Name returns the given string.
        /// </summary>
        private static IUser User(string name) => Mock.Of<IUser>(u => u.Name == name);

        [Fact]
        public void Login_AsAnotherUserThanTheOneLoggedIn_ChecksThatUsersPassword()
        {
            // A security context in which alice is logged in and bob's password is "secret".
            var session = new Mock<ISessionInfo>().SetupAllProperties().Object;
            var current = User("alice");
            var security = new Mock<ISharedSecurityContext>();
            // Returning through a lambda makes CurrentUser read the variable at each call, so it
            // follows the changes made by the Logoff and Login callbacks.
            security.Setup(s => s.CurrentUser).Returns(() => current);
            security.Setup(s => s.SessionInfo).Returns(session);
            security.Setup(s => s.Logoff()).Callback(() => current = null);
            security.Setup(s => s.Login(It.IsAny<NetworkCredential>(), It.IsAny<ILoginOptions>()))
                    .Returns((NetworkCredential credential, ILoginOptions options) =>
                    {
                        // The session object is shared with the mock and the context. Its
                        // SecurityDenialReason becomes Valid only for bob with "secret", and only
                        // then does the current user switch to bob.
                        var valid = credential.UserName == "bob" && credential.Password == "secret";
                        session.SecurityDenialReason = valid ? InvalidCredentialReason.Valid : InvalidCredentialReason.InvalidCredentials;
                        if (valid)
                            current = User("bob");
                        return session;
                    });
            var facade = Mock.Of<ISharedMetadataFacade>(f => f.InstanceId == Guid.NewGuid());
            var context = new SharedMetadataContext("Data Source=localhost;Initial Catalog=braraVioCRM")
            {
                SecurityInstance = security.Object,
                Scope = ComponentFactory.CurrentScope.BeginLifetimeScope(b => b.RegisterInstance(facade).As<ISharedMetadataFacade>())
            };

            Assert.Throws<UnauthorizedAccessException>(() => context.Login(new NetworkCredential("bob", "wrong"), null));
            Assert.Same(context, context.Login(new NetworkCredential("bob", "secret"), null));
            Assert.Equal(facade.InstanceId, session.MetadataIntanceId);
        }
    }
}
