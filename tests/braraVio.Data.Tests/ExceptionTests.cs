/*
 * Checks that each exception type of the data and cache libraries builds its message text from its
 * constructor arguments. The data exceptions are compared word for word with their resource texts,
 * and the cache exceptions with their "braraVio cache:" texts. One case checks only that the
 * creation-failed exception derives from the cache base type.
 */
using System;
using braraVio.Common.Cache.Diagnostics;
using braraVio.Data.Public.Diagnostics;
using Xunit;

namespace braraVio.Data.Tests
{
    public class ExceptionTests
    {
        [Fact]
        public void DataExceptions_CarryTheirResourceMessages()
        {
            var id = Guid.NewGuid();
            Assert.Equal($"An entry with the key '{id}' already exists.", new DuplicateEntryException(id).Message);
            // The key is kept as the Guid's string form.
            Assert.Equal(id.ToString(), new DuplicateEntryException(id).Key);
            Assert.Equal("The key of an entity of type 'System.String' is not set.", new EmptyKeyException(typeof(string)).Message);
            Assert.Equal("The property 'Title' was not found on type 'System.String'.", new PropertyNotFoundException(typeof(string), "Title").Message);
            Assert.Equal("An unexpected error occurred: disk full", new UnexpectedErrorException("disk full").Message);
            // A message passed as the second argument replaces the resource text entirely, so
            // Message is just that string.
            Assert.Equal("given", new EmptyKeyException(typeof(string), "given").Message);
        }

        [Fact]
        public void CacheExceptions_CarryTheirMessages()
        {
            Assert.Equal("braraVio cache: type 'System.String' has not been registered with the cache!",
                new BraraVioCacheUnknownTypeException(typeof(string)).Message);
            Assert.Equal("braraVio cache: item of type 'System.String' not found with key 'k1'!",
                new BraraVioCacheNotFoundException(typeof(string), "k1").Message);
            Assert.IsAssignableFrom<BraraVioCacheException>(new BraraVioCacheCreationFailedException(typeof(int), 7));
            // With a null type the name slot stays empty, which leaves two spaces after "type".
            Assert.Equal("braraVio cache: type  has already been registered with the cache", new BraraVioCacheDuplicateTypeException(null).Message);
        }
    }
}
