/*
 * Describes a language by LCID, its names, its two- and three-letter ISO codes, a numeric unique
 * id and a read-only Guid object id.
 */
using System;

namespace braraVio.Data.Contracts
{
    /// <summary>
    /// Language definition interface
    /// </summary>
    public interface ILanguage
    {
        int Lcid { get; set; }
        string Name { get; set; }

        string NativeName { get; set; }
        Guid ObjectId { get; }
        string ThreeLetterIsoLanguageName { get; set; }

        string TwoLetterIsoLanguageName { get; set; }

        int UniqueId { get; set; }
    }
}
