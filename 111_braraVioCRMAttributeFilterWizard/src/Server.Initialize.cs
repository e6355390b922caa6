using Application = braraVio.Interop.Data.Application;

namespace braraVio.CRM.AttributeFilterWizard
{
	/// <summary>
	/// The IServer member that the host calls first: it hands over the client application, whose
	/// open database the wizard works on, and passes both on to the static data layer.
	/// </summary>
	public partial class Server
	{
		public void Initialize(Application orgData)
		{
			OrgData = orgData;
			Database = orgData.Database;
			InitializeDbServer();
		}
	}
}
