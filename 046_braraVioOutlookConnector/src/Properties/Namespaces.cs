// The namespace braraVio.Outlook.Connector.AddIn that the automation object imports; none of its
// types is used (the add-in's own types stand in braraVio.Outlook.Connector), and no other part
// holds it.
namespace braraVio.Outlook.Connector.AddIn
{
}
