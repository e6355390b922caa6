using System.Collections.Generic;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.Web.Models
{
    /// <summary>
    /// A mobile page: its empty record, the current oid, the home/back/next links and the oid
    /// cookies of the four record kinds.
    /// </summary>
    public class MobileNavigationModel
    {
        public MobileNavigationModel(IOrgDataIdentification model)
        {
            Model = model;
        }

        public IOrgDataIdentification Model { get; }

        public string CurrentOid { get; set; }

        public IDictionary<string, string> Entities { get; } = new Dictionary<string, string>();

        public string BackLink { get; set; }

        public string BackText { get; set; }

        public string HomeLink { get; set; }

        public string HomeText { get; set; }

        public string NextCookieName { get; set; }

        public string NextLink { get; set; }

        public string NextText { get; set; }

        public bool IsBackVisible { get; set; }

        public bool IsHomeVisible { get; set; }

        public bool IsNextVisible { get; set; }
    }
}
