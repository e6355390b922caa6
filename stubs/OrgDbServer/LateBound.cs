// Stand-in for the OrgDb members that the parts' Visual Basic reaches late bound, by name (Option
// Strict off, on an Object or on a member that the interop declares only as get_X): each answers as
// its get_X form or the explicit interface member beside it does. The parser's core functions are
// those that the stand-in's parser evaluates; their argument and result types are not declared.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace braraVio.Interop.DbServer
{
    public partial class DatabaseClass
    {
        public bool Transacting(OrgDbTransactionTypesEnum XType = OrgDbTransactionTypesEnum.ORGDB_XTYPE_ALL) => get_Transacting(XType);
    }

    internal sealed partial class TablesImpl
    {
        public Tenant ActiveTenant { get => ((Tables)this).get_ActiveTenant(); set => ((Tables)this).set_ActiveTenant(value); }
    }

    internal sealed partial class TableImpl
    {
        public ParserRequest TitlePrq => ((_Table)this).get_TitlePrq();
    }

    internal sealed partial class FieldImpl
    {
        public ParserRequest SaveValuePrq => ((Field)this).get_SaveValuePrq();
        public ParserRequest SaveCheckErrorMessagePrq => ((Field)this).get_SaveCheckErrorMessagePrq();
    }

    internal sealed partial class IndexImpl
    {
        public string DisplayName(OrgDbDisplayNameEnum Options = OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL) => get_DisplayName(Options);
    }

    internal sealed partial class UserImpl
    {
        public string DisplayName(OrgDbDisplayNameEnum Options = OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL) => get_DisplayName(Options);
    }

    internal sealed partial class TenantImpl
    {
        public Permission Permission => ((Tenant)this).get_Permission();
    }

    internal sealed partial class PermissionImpl
    {
        public bool IsPermitted(object varUser = null) => ((Permission)this)[varUser];
    }

    public partial class PersistVarClass
    {
        public OrgDbPersistVarEnum Options => ((_PersistVar)this).Options;
        public Table Table => ((_PersistVar)this).Table;
        public ParserRequest ParserRequest => ((_PersistVar)this).get_ParserRequest();
        public void SelectIndex(int lIndex) => ((_PersistVar)this).SelectIndex(lIndex);
    }

    internal sealed partial class ParserImpl
    {
        public IEnumerable CoreFunctions => OrgDbExpression.CoreFunctionNames.Select(name => (CoreFunction)new CoreFunctionImpl(name)).ToList();
    }

    internal sealed partial class OrgDbExpression
    {
        // The functions of Expressions.cs, ActiveTenant() (HtmlEMails.cs) and RecordOid("Table") (TaskManager.cs).
        internal static IEnumerable<string> CoreFunctionNames => Functions.Concat(new[] { "ACTIVETENANT", "RECORDOID" });
    }

    internal sealed partial class CoreFunctionImpl : CoreFunction
    {
        public CoreFunctionImpl(string name) { Name = name; }
        public string Name { get; }
        public System.Array ArgumentTypes => new OrgDbValTypesEnum[0];
        public OrgDbValTypesEnum ReturnType => OrgDbValTypesEnum.ORGDB_VALTYPE_UNKNOWN;
    }
}
