using System;
using System.Globalization;
using System.Text.RegularExpressions;

using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace braraVio.Data.Common.ComponentModel
{
  public class DecimalJsonConverter : JsonConverter
  {
    #region Fields

    /// <summary>
    /// Matches numbers of 1 to 29 whole digits, with sign and fraction, and an m suffix, as
    /// WriteJson writes them, for example "42m", "1.5m" and "-3m".
    /// </summary>
    private readonly Regex _decimalFilter = new Regex(@"^-?\d{1,29}(\.\d+)?m$");

    #endregion

    #region Overrides of JsonConverter

    public override bool CanConvert(Type objectType)
    {
      // Claiming string sends strings through WriteJson and ReadJson, which keep string tokens strings.
      return objectType == typeof(decimal) ||
             objectType == typeof(decimal ?) ||
             objectType == typeof(string);
    }

    public override object ReadJson
    (JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
    {
      var jToken = JToken.Load(reader);
      if ( jToken.Type == JTokenType.Float || jToken.Type == JTokenType.Integer )
        return jToken.ToObject<decimal>();
      if ( jToken.Type == JTokenType.String ) {
        if ( objectType != typeof(string) && _decimalFilter.IsMatch(jToken.ToString()) ) {
          var stringValue = jToken.ToString();
          // Drops the trailing m, so "42m" becomes "42" and then 42m.
          stringValue = stringValue.Remove(stringValue.Length - 1);

          return Convert.ToDecimal(stringValue, CultureInfo.InvariantCulture);
        }

        // Strings without the suffix pass through unchanged, even when the target type is decimal.
        return jToken.ToString();
      }

      if ( jToken.Type == JTokenType.Null && objectType != typeof(decimal) ) return null;

      throw new JsonSerializationException("Unexpected token type: " + jToken.Type);
    }

    public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
    {
      decimal?
        nullableDecimal = null;
      if ( value != null ) {
        nullableDecimal = value as decimal?;
        // Writes decimals as strings with an m suffix, for example 1.5 becomes "1.5m". Strings are
        // written as they are.
        if ( nullableDecimal.HasValue ) writer.WriteValue(Convert.ToString(nullableDecimal, CultureInfo.InvariantCulture) + "m");
        else writer.WriteValue(value);
      }
    }

    #endregion
  }
}
