/*
 * Builds the list of root nodes for the attribute tree as soon as it is constructed. When a
 * license is present, the server is an SQL database and the database contains the views, the nodes
 * come from TableManager.GetNodes with the showExpired flag. Otherwise Items holds a single node
 * whose Name is a localized message.
 */
using log4net;
using braraVio.CRM.AttributeFilterWizard.DbServer;
using braraVio.CRM.AttributeFilterWizard.Model;
using braraVio.CRM.AttributeFilterWizard.UI.Resources.Localization;
using System;
using System.Collections.Generic;
using System.Reflection;

namespace braraVio.CRM.AttributeFilterWizard.UI.ViewModels
{
    public class TreeViewModel
    {
        private static readonly ILog _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private TableManager _tableManager;

        public TreeViewModel(bool showExpired)
        {
            _tableManager = new TableManager();
            BuildTree(showExpired);
        }

        public TreeViewModel Tree => this;

        private void BuildTree(bool showExpired)
        {
            try
            {
                // Checks run in the order license, SQL database, views, and the first one that
                // fails decides the message.
                if (Server.HasLicense)
                {
                    if (Server.IsSqlDb)
                    {
                        if (_tableManager.DbContainsViews())
                        {
                            Items = _tableManager.GetNodes(showExpired);
                        }
                        else
                        {
                            Items = ErrorNode(Strings.Note_SqlViewsMissing);
                        }
                    }
                    else
                    {
                        Items = ErrorNode(Strings.Note_SqlDatabaseRequired, true);
                    }
                }
                else
                {
                    Items = ErrorNode(Strings.Note_LicenseMissing);
                }
            }
            catch (Exception ex)
            {
                // Exceptions are logged as fatal and rethrown, so the caller decides how to react;
                // MainViewModel.LoadTree shuts the application down.
                _log.Fatal(ex.ToString());
                throw ex;
            }
        }

        /// <summary>
        /// The message node has IsValid false only for the SQL-database warning, and true
        /// otherwise.
        /// </summary>
        private List<NodeViewModel> ErrorNode(string name, bool warning = false)
        {
            NodeViewModel entity = new NodeViewModel()
            {
                Name = name,
                IsValid = !warning
            };

            List<NodeViewModel> vmList = new List<NodeViewModel>
            {
                entity
            };

            return vmList;
        }

        public List<NodeViewModel> Items { get; set; }
    }
}
