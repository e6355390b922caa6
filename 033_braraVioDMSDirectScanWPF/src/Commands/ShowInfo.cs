using braraVio.Interop.Extensions;

using System;
using System.Windows;
using System.Windows.Input;


using System.Reflection;
using System.Runtime.InteropServices;


namespace braraVio.DMS_DirectScanWPF.Commands
{
    class ShowInfo : ICommand
    {
        private ViewModel _viewModel;
        private Window showInfoWindow;
       
        private Object[] customAttributes;

        private string assemblyGuid = string.Empty;
        private string assemblyTitle = string.Empty;
        private string assemblyDescription = string.Empty;
        private string assemblyCompany = string.Empty;
        private string assemblyCopyright = string.Empty;
        private string assemblyFileVersion = string.Empty;
        private string OSDDSOCRFeaturecodeExist = string.Empty;
        private string OSDDS7FeaturecodeExist = string.Empty;

        internal ShowInfo(ViewModel viewModel)
        {
            _viewModel = viewModel;
        }

        public bool CanExecute(object parameter)
        {
            return true;
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public void Execute(object parameter)
        {
            Assembly myAssembly = Assembly.GetEntryAssembly();
            // Passing false means inherited attributes are not collected; only attributes declared
            // on the entry assembly itself are read.
            object[] customAttributes = myAssembly.GetCustomAttributes(false);

            string assemblyGuid = string.Empty;
            string assemblyTitle = string.Empty;
            string assemblyDescription = string.Empty;
            string assemblyCompany = string.Empty;
            string assemblyCopyright = string.Empty;
            string assemblyFileVersion = string.Empty;
            string OSDDSOCRFeaturecodeExist = string.Empty;
            string OSDDS7FeaturecodeExist = string.Empty;

            // Each attribute is matched by its exact runtime type, so a subclass of one of these
            // attribute types is not picked up.
            foreach (var attribute in customAttributes)
            {
                if (attribute.GetType() == typeof(GuidAttribute))
                {
                    assemblyGuid = ((GuidAttribute)attribute).Value.ToString();
                }
                if (attribute.GetType() == typeof(AssemblyTitleAttribute))
                {
                    assemblyTitle = ((AssemblyTitleAttribute)attribute).Title.ToString();
                }
                if (attribute.GetType() == typeof(AssemblyDescriptionAttribute))
                {
                    assemblyDescription = ((AssemblyDescriptionAttribute)attribute).Description.ToString();
                }
                if (attribute.GetType() == typeof(AssemblyCompanyAttribute))
                {
                    assemblyCompany = ((AssemblyCompanyAttribute)attribute).Company.ToString();
                }
                if (attribute.GetType() == typeof(AssemblyCopyrightAttribute))
                {
                    assemblyCopyright = ((AssemblyCopyrightAttribute)attribute).Copyright.ToString();
                }

                // The build number comes from the assembly name's Version, not from a file version
                // attribute, and is shown in its dotted form.
                AssemblyName name = myAssembly.GetName();
                Version version = name.Version;
                assemblyFileVersion = version.ToString();
            }

            // The Database indexer is read as a boolean for each feature code. Each flag only
            // selects which of two fixed lines appears in the message.
            if (_viewModel.OrgApplication.Database["OSDDSOCR"])
            {
                OSDDSOCRFeaturecodeExist = "OSDDOCR Feature (aktiviert)";
            }
            else
            {
                OSDDSOCRFeaturecodeExist = "OSDDOCR Feature (nicht aktiviert)";
            }
            
            if (_viewModel.OrgApplication.Database["OSDDS7"])
            {
                OSDDS7FeaturecodeExist = "OSDDS7 Feature (aktiviert)";
            }
            else
            {
                OSDDS7FeaturecodeExist = "OSDDS7 Feature (nicht aktiviert";
            }

            MessageBox.Show("braraVio DMS Direct Scan 2.0" + "\n" + "(" + assemblyTitle + ")"
                                                        + "\n" + "Version: 2.2.3.2"
                                                        + "\n" + "Build: " + assemblyFileVersion
                                                        + "\n" + assemblyCopyright + " " + assemblyCompany
                                                        + "\n\n" + assemblyDescription
                                                        + "\n\n" + OSDDS7FeaturecodeExist
                                                        + "\n" + OSDDSOCRFeaturecodeExist
                                                        + "\n\n" + "Codierung: K.Lindner" 
                                                        + "\n" + "Konzept und Design: K. Lindner, M. Hofer"
                                                        + "\n" + "Qualitätssicherung: J. Weber, P. Arslan, M. Hofer"
                , "braraVio DMS Direct Scan 2.0", MessageBoxButton.OK, MessageBoxImage.Information);
        }
    }
}
