using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using braraVio.Interop.DbServer;

namespace braraVio.Outlook.Synchronisation.Common.Utilities.Parsers;

/// <summary>
///     Provides methods for parsing different parts of an Outlook email message.
/// </summary>
public class OlEmailItem
{
    /// <summary>
    ///     Parses the subject of an Outlook email message.
    /// </summary>
    /// <param name="subjects">The list of subjects to parse.</param>
    /// <param name="odb">The Database object.</param>
    /// <returns>The parsed subject.</returns>
    public static string ParseSubject(List<string> subjects, Database odb)
    {
        // Each non-empty entry is either evaluated as a database string expression or written as
        // literal text, and the pieces are joined with no separator.
        using (var writer = new StringWriter())
        {
            foreach (var subject in subjects)
                if (!string.IsNullOrEmpty(subject))
                {
                    var tmpStr = subject;
                    // A whole entry wrapped in double percent signs is unwrapped before checking.
                    // Replace strips every "%%", including any in the middle.
                    if (tmpStr.StartsWith("%%") && tmpStr.EndsWith("%%"))
                        tmpStr = tmpStr.Replace("%%", string.Empty);
                    int errorCode;
                    // A negative return from CheckExpression is taken to mean the text is a valid
                    // expression. Any other result writes the text literally.
                    if (odb.Parser.CheckExpression(tmpStr, out errorCode) < 0)
                    {
                        var evalResult =
                            (string)odb.Parser
                                .CreateRequest(tmpStr, OrgDbCreateRequestEnum.ORG_DB_REQUEST_EVAL_STRING)
                                .Evaluate();
                        // A subject is a single line, so line breaks in the evaluated value become
                        // spaces. A null or empty result adds nothing.
                        if (!string.IsNullOrEmpty(evalResult)) writer.Write(evalResult.Replace("\r\n", " "));
                    }
                    else
                    {
                        writer.Write(tmpStr);
                    }
                }

            return writer.ToString();
        }
    }

    /// <summary>
    ///     Parses the body of an Outlook email message.
    /// </summary>
    /// <param name="body">The list of body lines to parse.</param>
    /// <param name="odb">The Database object.</param>
    /// <returns>The parsed body.</returns>
    public static string ParseBody(List<string> body, Database odb)
    {
        // Lines are written back to back with no line separator added, so any breaks must already
        // be in the lines.
        if (body.Count == 0) return string.Empty;
        using (var writer = new StringWriter())
        {
            foreach (var line in body)
            {
                var parsedLine = line;
                // The lazy match keeps each placeholder separate. In "%%A%% x %%B%%" it finds
                // "%%A%%" and "%%B%%", not one span covering both.
                var regex = new Regex("%%.*?%%");
                var matches = regex.Matches(line);
                foreach (Match match in matches)
                {
                    var expression = match.Value.Replace("%%", string.Empty);
                    int errorCode;
                    if (odb.Parser.CheckExpression(expression, out errorCode) < 0)
                    {
                        var evalResult = (string)odb.Parser
                            .CreateRequest(expression, OrgDbCreateRequestEnum.ORG_DB_REQUEST_EVAL_STRING).Evaluate();
                        // A placeholder that is not a valid expression, or that evaluates to null,
                        // stays in the text unchanged. An empty result removes it.
                        if (evalResult != null) parsedLine = parsedLine.Replace(match.Value, evalResult);
                    }
                }

                writer.Write(parsedLine);
            }

            return writer.ToString();
        }
    }

    /// <summary>
    ///     Parses the email CC or BCC fields of an Outlook email message.
    /// </summary>
    /// <param name="recipients">The list of CC or BCC recipients to parse.</param>
    /// <param name="odb">The Database object.</param>
    /// <returns>The parsed CC or BCC recipients.</returns>
    public static string ParseMailCCandBCC(List<string> recipients, Database odb)
    {
        // Every address ends with exactly one semicolon, so "a;" and "b" give "a;b;", with a
        // trailing separator.
        using (var writer = new StringWriter())
        {
            foreach (var recipient in ParseMailAdresses(recipients, odb))
                writer.Write(recipient + (recipient.EndsWith(";") ? "" : ";"));
            return writer.ToString();
        }
    }

    /// <summary>
    ///     Parses the mail TO field of an Outlook email message.
    /// </summary>
    /// <param name="recipients">The list of TO recipients to parse.</param>
    /// <param name="odb">The Database object.</param>
    /// <returns>The parsed TO recipients.</returns>
    public static List<string> ParseMailAdresses(List<string> recipients, Database odb)
    {
        var parsedRecipients = new List<string>();
        // An empty list returns an empty list, and so does a list whose entries all resolve to
        // blank.
        if (recipients.Count == 0) return parsedRecipients;
        foreach (var recipient in recipients)
            if (!string.IsNullOrEmpty(recipient))
            {
                var tmpRecipient = recipient;
                if (tmpRecipient.StartsWith("%%") && tmpRecipient.EndsWith("%%"))
                    tmpRecipient = tmpRecipient.Replace("%%", string.Empty);
                int errorCode;
                if (odb.Parser.CheckExpression(tmpRecipient, out errorCode) < 0)
                {
                    var evalResult = (string)odb.Parser
                        .CreateRequest(tmpRecipient, OrgDbCreateRequestEnum.ORG_DB_REQUEST_EVAL_STRING).Evaluate();
                    // Evaluated addresses that are whitespace only are dropped. Literal entries
                    // are kept as they are.
                    if (!string.IsNullOrWhiteSpace(evalResult)) parsedRecipients.Add(evalResult);
                }
                else
                {
                    parsedRecipients.Add(tmpRecipient);
                }
            }

        return parsedRecipients;
    }

    /// <summary>
    ///     Parses the signature of an Outlook email message.
    /// </summary>
    /// <param name="signature">The list of signature lines to parse.</param>
    /// <param name="odb">The Database object.</param>
    /// <returns>The parsed signature.</returns>
    public static string ParseSignature(List<string> signature, Database odb)
    {
        // Unlike the other parsers, null entries are not skipped here, and a literal line is
        // appended in its original form, percent signs included.
        if (signature.Count == 0) return string.Empty;
        var result = string.Empty;
        foreach (var sig in signature)
        {
            var tmpStr = sig;
            if (tmpStr.StartsWith("%%") && tmpStr.EndsWith("%%")) tmpStr = tmpStr.Replace("%%", string.Empty);
            int errorCode;
            if (odb.Parser.CheckExpression(tmpStr, out errorCode) < 0)
            {
                var evalResult = (string)odb.Parser.CreateRequest(tmpStr, OrgDbCreateRequestEnum.ORG_DB_REQUEST_EVAL_STRING)
                    .Evaluate();
                // A null evaluation appends nothing, because string concatenation treats null as
                // empty.
                result += evalResult;
            }
            else
            {
                result += sig;
            }
        }

        return result;
    }
}
