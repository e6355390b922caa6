using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Office.Interop.Outlook;
using braraVio.ePost.Filing;
using System.Windows.Media;

namespace braraVio.Outlook.Connector
{
    public abstract class BaseFileable : IQueryable
    {
        #region Members

        protected readonly Dictionary<string, System.Func<object>> Responses = new Dictionary<string, System.Func<object>>();

        #endregion

        #region Properties

        public virtual List<object[]> OlItems { get; } = new List<object[]>();

        public virtual bool IsRecurring { get; set; } = false;

        #endregion

        #region IFileable Members

        public abstract string DataType { get; }
        public abstract ImageSource Image { get; }
        public abstract string Text { get; }
        public abstract void BeginQuery();

        public abstract void EndQuery();

        public abstract object Query(string key);

        public abstract object Query(string key, int index);

        public abstract bool RespondsTo(string key);

        public abstract Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token);

        public abstract Folder GetCurrentFolder();

        #endregion

        #region IQueryable members

        /// <summary>
        /// Z_OID of BinderMaster to which the Score-D object is connected.
        /// </summary>
        public virtual string OrgId { get; set; }

        /// <summary>
        /// Access table of the BinderMaster to which the Score-D object is connected.
        /// </summary>
        public virtual string OrgTableName { get; set; }

        #endregion

    }

}
