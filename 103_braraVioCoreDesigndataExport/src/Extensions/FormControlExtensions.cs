/*
 * Reads expression texts, ids and settings off legacy form controls and table layouts for the
 * design-data export. Each FormControl helper casts to the _FormControl interface to reach its
 * members, so a control that does not implement it throws InvalidCastException. A missing parser
 * request yields null through the null-conditional access rather than an exception.
 */
using System;
using System.Text;
using braraVio.Core.Interop.Extensions;

using OrgDataInterop = braraVio.Interop.Data;
using OrgInterop = braraVio.Interop;


namespace braraVio.Core.DesigndataExport.Extensions
{
    public static class FormControlExtensions
    {
        public static Int32 DecimalDigits(this OrgDataInterop.FormControl formControl)
        {
            return ((OrgDataInterop._FormControl)formControl).Decimals;
        }

        /// <summary>
        /// Returns null when the control has no bound field, so callers must handle controls
        /// without data binding.
        /// </summary>
        public static Guid? FieldObjectId(this OrgDataInterop.FormControl formControl)
        {
            if (((OrgDataInterop._FormControl)formControl).Field != null)
            {
                // The legacy object id is a string of 8 units holding the Guid's bytes; any other
                // length throws in the constructor.
                return new Guid(((OrgDataInterop._FormControl)formControl).Field._Oid.OidBytes());
            }
            return null;
        }

        public static String FontParserExpression(this OrgDataInterop.FormControl formControl)
        {
            return ((OrgDataInterop._FormControl)formControl).FontPrq?.Expression;
        }

        public static Guid? LookupValuesOid(this OrgDataInterop.FormControl formControl)
        {
            OrgInterop.DbServer.PersistVar lookupValues = ((OrgDataInterop._FormControl)formControl).LookupValues;
            if (lookupValues == null)
            {
                return null;
            }
            // Uses the same id conversion as the field id: the Guid is built from the bytes of the
            // lookup values' legacy id.
            return new Guid(((OrgInterop.DbServer._PersistVar)lookupValues)._Oid.OidBytes());
        }

        public static String ParserExpression(this OrgDataInterop.FormControl formControl)
        {
            // Unlike the other expression readers, any exception while reading the parser request
            // is swallowed and returned as null. Callers therefore cannot tell a failure from an
            // absent expression.
            try
            {
                return ((OrgDataInterop._FormControl)formControl).ParserRequest?.Expression;
            }
            catch
            {
                return null;
            }
        }

        public static String TooltipExpression(this OrgDataInterop.FormControl formControl)
        {
            return ((OrgDataInterop._FormControl)formControl).ToolTipParserRequest?.Expression;
        }
        public static String ViewStateExpression(this OrgDataInterop.FormControl formControl)
        {
            return ((OrgDataInterop._FormControl)formControl).ViewStatePrq?.Expression;
        }


        public static String TitleExpression(this OrgDataInterop.TableLayout formControl)
        {
            return formControl.TitlePrq?.Expression;
        }
    }
}
