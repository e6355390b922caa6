// Stand-in for the SolsaNor coclass TAPITextClass: the texts of TAPI values, here the names of the
// call states that a value holds (e.g. "CONNECTED"), joined by the separator.
namespace SolsaNor
{
    using System;
    using System.Linq;

    public partial class TAPITextClass : TAPIText
    {
        private string parent;

        public void Init(ref string parent) => this.parent = parent;

        public string get_TAPILineCallStates(ref eTAPILineCallStates Value, ref string Separator)
        {
            var value = Value;
            return string.Join(Separator, Enum.GetNames(typeof(eTAPILineCallStates))
                .Where(name => name.StartsWith("LINECALLSTATE_") && name != "LINECALLSTATE_ALL")
                .Where(name => (value & (eTAPILineCallStates)Enum.Parse(typeof(eTAPILineCallStates), name)) != 0)
                .Select(name => name.Substring("LINECALLSTATE_".Length)));
        }
    }
}
