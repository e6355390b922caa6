using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Reflection;
using log4net;
using braraVio.Outlook.Connector.Composition;

namespace braraVio.Outlook.Connector
{
	public sealed partial class ThisAddIn
	{
		static ThisAddIn()
		{
			Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
			Composer = new ServiceComposer();
		}

		[DebuggerNonUserCode]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public ThisAddIn(Microsoft.Office.Tools.Outlook.Factory factory, IServiceProvider serviceProvider)
			: base(factory, serviceProvider, "AddIn", "ThisAddIn")
		{
			missing = Type.Missing;
			Globals.Factory = factory;
		}

		[DebuggerNonUserCode]
		[GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected override void Initialize()
		{
			base.Initialize();
			Application = GetHostItem<Microsoft.Office.Interop.Outlook.Application>(typeof(Microsoft.Office.Interop.Outlook.Application), "Application");
			Globals.ThisAddIn = this;
			System.Windows.Forms.Application.EnableVisualStyles();
			InitializeCachedData();
			InitializeControls();
			InitializeComponents();
			InitializeData();
		}

		[DebuggerNonUserCode]
		[GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected override void FinishInitialization()
		{
			InternalStartup();
			OnStartup();
		}

		[DebuggerNonUserCode]
		[GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected override void InitializeDataBindings()
		{
			BeginInitialization();
			BindToData();
			EndInitialization();
		}

		[DebuggerNonUserCode]
		[GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		private void InitializeCachedData()
		{
			if (DataHost == null)
				return;

			if (DataHost.IsCacheInitialized)
				DataHost.FillCachedData(this);
		}

		[DebuggerNonUserCode]
		[GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		private void InitializeData()
		{
		}

		[DebuggerNonUserCode]
		[GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		private void BindToData()
		{
		}

		[DebuggerNonUserCode]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		private void StartCaching(string MemberName)
		{
			DataHost.StartCaching(this, MemberName);
		}

		[DebuggerNonUserCode]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		private void StopCaching(string MemberName)
		{
			DataHost.StopCaching(this, MemberName);
		}

		[DebuggerNonUserCode]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		private bool IsCached(string MemberName)
		{
			return DataHost.IsCached(this, MemberName);
		}

		[DebuggerNonUserCode]
		[GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		private void BeginInitialization()
		{
			this.BeginInit();
			CustomTaskPanes.BeginInit();
		}

		[DebuggerNonUserCode]
		[GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		private void EndInitialization()
		{
			CustomTaskPanes.EndInit();
			this.EndInit();
		}

		[DebuggerNonUserCode]
		[GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		private void InitializeControls()
		{
			CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(null, null, "CustomTaskPanes", "CustomTaskPanes", this);
		}

		[DebuggerNonUserCode]
		[GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		private void InitializeComponents()
		{
		}

		[DebuggerNonUserCode]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		private bool NeedsFill(string MemberName)
		{
			return DataHost.NeedsFill(this, MemberName);
		}

		[DebuggerNonUserCode]
		[GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected override void OnShutdown()
		{
			CustomTaskPanes.Dispose();
			base.OnShutdown();
		}
	}
}
